' Stand-in for PowerPoint and its interop assembly, which cannot be had here. It holds only the
' members that MessagePoint calls: it opens a .pptx and knows its slides (hidden flag, timings);
' its slide show has no window, advances by the slides' timings, loops while LoopUntilStopped and
' raises the Application events. CreateObject("PowerPoint.Application") finds it by its ProgId.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports DocumentFormat.OpenXml.Packaging
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Core
    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
    End Enum
End Namespace

Namespace Microsoft.Office.Interop.PowerPoint

    Public Enum PpWindowState
        ppWindowMinimized = 2
    End Enum

    Public Enum PpSlideShowType
        ppShowTypeKiosk = 3
    End Enum

    Public Enum PpSlideShowAdvanceMode
        ppSlideShowUseSlideTimings = 2
    End Enum

    Public Enum PpSlideShowPointerType
        ppSlideShowPointerAlwaysHidden = 3
    End Enum

    Public Enum PpSlideShowState
        ppSlideShowRunning = 1
        ppSlideShowPaused = 2
    End Enum

    ''' <summary>A 1-based collection, as PowerPoint's are.</summary>
    Public Class Items(Of T)
        Friend ReadOnly List As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                SyncLock List
                    Return List.Count
                End SyncLock
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                SyncLock List
                    Return List(index - 1)
                End SyncLock
            End Get
        End Property
    End Class

    <ProgId("PowerPoint.Application")>
    Public Class Application
        Public Event PresentationOpen(ByVal Pres As Presentation)
        Public Event PresentationClose(ByVal Pres As Presentation)
        Public Event SlideShowBegin(ByVal Wn As SlideShowWindow)
        Public Event SlideShowEnd(ByVal Pres As Presentation)
        Public Event SlideShowNextSlide(ByVal Wn As SlideShowWindow)

        Public ReadOnly Property Presentations As New Presentations(Me)
        Public ReadOnly Property SlideShowWindows As New Items(Of SlideShowWindow)
        Public ReadOnly Property Version As String = "16.0"
        Public Property ShowWindowsInTaskbar As MsoTriState = MsoTriState.msoTrue
        Public Property Visible As MsoTriState
        Public Property WindowState As PpWindowState

        Public Sub Quit()
            Do While Presentations.Count > 0
                Presentations(1).Close()
            Loop
        End Sub

        Friend Sub Opened(ByVal p As Presentation)
            RaiseEvent PresentationOpen(p)
        End Sub

        Friend Sub Closed(ByVal p As Presentation)
            RaiseEvent PresentationClose(p)
        End Sub

        Friend Sub ShowBegun(ByVal w As SlideShowWindow)
            RaiseEvent SlideShowBegin(w)
        End Sub

        Friend Sub ShowEnded(ByVal p As Presentation)
            RaiseEvent SlideShowEnd(p)
        End Sub

        Friend Sub NextSlide(ByVal w As SlideShowWindow)
            RaiseEvent SlideShowNextSlide(w)
        End Sub
    End Class

    Public Class Presentations
        Inherits Items(Of Presentation)
        Private ReadOnly _App As Application

        Friend Sub New(ByVal app As Application)
            _App = app
        End Sub

        ''' <summary>Reads the slides of a .pptx in show order: hidden flag and timing.</summary>
        Public Function Open(ByVal FileName As String, Optional ByVal [ReadOnly] As MsoTriState = MsoTriState.msoFalse, Optional ByVal Untitled As MsoTriState = MsoTriState.msoFalse, Optional ByVal WithWindow As MsoTriState = MsoTriState.msoTrue) As Presentation
            Dim p As New Presentation(_App, IO.Path.GetFullPath(FileName))
            Using doc As PresentationDocument = PresentationDocument.Open(FileName, False)
                Dim part As PresentationPart = doc.PresentationPart
                For Each id As DocumentFormat.OpenXml.Presentation.SlideId In part.Presentation.SlideIdList.Elements(Of DocumentFormat.OpenXml.Presentation.SlideId)()
                    Dim sld = CType(part.GetPartById(id.RelationshipId), SlidePart).Slide
                    Dim s As New Slide(p)
                    If sld.Show IsNot Nothing AndAlso Not sld.Show.Value Then s.SlideShowTransition.Hidden = MsoTriState.msoTrue
                    Dim advTm = sld.Descendants(Of DocumentFormat.OpenXml.Presentation.Transition)().Select(Function(t) t.AdvanceAfterTime).FirstOrDefault(Function(a) a IsNot Nothing)
                    If advTm IsNot Nothing Then
                        s.SlideShowTransition.AdvanceOnTime = MsoTriState.msoTrue
                        s.SlideShowTransition.AdvanceTime = CSng(advTm.Value) / 1000
                    End If
                    p.Slides.List.Add(s)
                Next
            End Using
            SyncLock List
                List.Add(p)
            End SyncLock
            _App.Opened(p)
            Return p
        End Function
    End Class

    Public Class Presentation
        Friend ReadOnly App As Application
        Public ReadOnly Property FullName As String
        Public Property Saved As MsoTriState = MsoTriState.msoTrue
        Public ReadOnly Property Slides As New Items(Of Slide)
        Public ReadOnly Property SlideShowSettings As New SlideShowSettings(Me)

        Friend Sub New(ByVal app As Application, ByVal fullName As String)
            Me.App = app
            Me.FullName = fullName
        End Sub

        Public Sub Close()
            For Each w In App.SlideShowWindows.List.ToArray()
                If w.Presentation Is Me Then w.View.Exit()
            Next
            SyncLock App.Presentations.List
                If Not App.Presentations.List.Remove(Me) Then Return
            End SyncLock
            App.Closed(Me)
        End Sub
    End Class

    Public Class Slide
        Private ReadOnly _Pres As Presentation
        Public ReadOnly Property SlideShowTransition As New SlideShowTransition

        Friend Sub New(ByVal pres As Presentation)
            _Pres = pres
        End Sub

        Public ReadOnly Property SlideNumber As Integer
            Get
                Return _Pres.Slides.List.IndexOf(Me) + 1
            End Get
        End Property

        Public Sub Delete()
            _Pres.Slides.List.Remove(Me)
            _Pres.Saved = MsoTriState.msoFalse
        End Sub
    End Class

    Public Class SlideShowTransition
        Public Property Hidden As MsoTriState = MsoTriState.msoFalse
        Public Property AdvanceOnTime As MsoTriState = MsoTriState.msoFalse
        Public Property AdvanceTime As Single
    End Class

    Public Class SlideShowSettings
        Private ReadOnly _Pres As Presentation
        Public Property LoopUntilStopped As MsoTriState = MsoTriState.msoFalse
        Public Property ShowType As PpSlideShowType
        Public Property AdvanceMode As PpSlideShowAdvanceMode = PpSlideShowAdvanceMode.ppSlideShowUseSlideTimings

        Friend Sub New(ByVal pres As Presentation)
            _Pres = pres
        End Sub

        Public Function Run() As SlideShowWindow
            Dim w As New SlideShowWindow(_Pres)
            SyncLock _Pres.App.SlideShowWindows.List
                _Pres.App.SlideShowWindows.List.Add(w)
            End SyncLock
            _Pres.App.ShowBegun(w)
            w.View.GoTo(1)
            Return w
        End Function
    End Class

    Public Class SlideShowWindow
        Public ReadOnly Property Presentation As Presentation
        Public ReadOnly Property View As SlideShowView

        Friend Sub New(ByVal pres As Presentation)
            Presentation = pres
            View = New SlideShowView(Me)
        End Sub

        Public Sub Activate()
        End Sub
    End Class

    ''' <summary>Shows one slide at a time; a timer moves on after the slide's AdvanceTime.</summary>
    Public Class SlideShowView
        Private ReadOnly _Window As SlideShowWindow
        Private ReadOnly _Timer As Timer
        Public Property PointerType As PpSlideShowPointerType
        Public Property State As PpSlideShowState = PpSlideShowState.ppSlideShowRunning
        Public ReadOnly Property CurrentShowPosition As Integer
        Private _Ended As Boolean

        Friend Sub New(ByVal window As SlideShowWindow)
            _Window = window
            _Timer = New Timer(Sub() [Next]())
        End Sub

        Public ReadOnly Property Slide As Slide
            Get
                Return _Window.Presentation.Slides(CurrentShowPosition)
            End Get
        End Property

        Friend Sub [GoTo](ByVal position As Integer)
            Dim pres As Presentation = _Window.Presentation
            SyncLock Me
                If _Ended Then Return
                If position > pres.Slides.Count Then
                    If pres.SlideShowSettings.LoopUntilStopped <> MsoTriState.msoTrue Then
                        [Exit]()
                        Return
                    End If
                    position = 1
                End If
                _CurrentShowPosition = position
                Dim t As SlideShowTransition = Slide.SlideShowTransition
                If t.AdvanceOnTime = MsoTriState.msoTrue AndAlso pres.SlideShowSettings.AdvanceMode = PpSlideShowAdvanceMode.ppSlideShowUseSlideTimings Then
                    _Timer.Change(CInt(t.AdvanceTime * 1000), Timeout.Infinite)
                End If
            End SyncLock
            pres.App.NextSlide(_Window)
        End Sub

        Public Sub [Next]()
            [GoTo](CurrentShowPosition + 1)
        End Sub

        Public Sub [Exit]()
            SyncLock Me
                If _Ended Then Return
                _Ended = True
                _Timer.Dispose()
            End SyncLock
            Dim app As Application = _Window.Presentation.App
            SyncLock app.SlideShowWindows.List
                app.SlideShowWindows.List.Remove(_Window)
            End SyncLock
            app.ShowEnded(_Window.Presentation)
        End Sub
    End Class

End Namespace
