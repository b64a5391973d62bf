/*
 * Four integer edges of a rectangle: left, top, right, bottom.
 */
namespace WaveSim
{
	public struct RECT {
		public int Left;    
		public int Top;     
		public int Right;   
		public int Bottom;  
	}

}
