Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Namespace AnalogClock

    ''' <summary>What Center, Marker and Hand share; the clock repaints an element on PropertyChanged.</summary>
    Friend Interface IElement
        Event PropertyChanged As PropertyChangedEventHandler
        ReadOnly Property BasePath() As GraphicsPath
        Property ClockRadius() As Single
        Sub Paint(ByVal e As PaintEventArgs)
        Sub UpdateBasePath()
        Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
    End Interface

    ''' <summary>Values equal those of SmoothingMode, which the elements cast them to.</summary>
    Public Enum SmoothMode
        [Default] = SmoothingMode.Default
        HighSpeed = SmoothingMode.HighSpeed
        HighQuality = SmoothingMode.HighQuality
        None = SmoothingMode.None
        AntiAlias = SmoothingMode.AntiAlias
    End Enum

    Public Enum CenterStyle
        Regular
        Turned
    End Enum

    <Flags()> Public Enum BorderStyles
        None = 0
        Circle = 1
        Rect = 2
    End Enum

    ''' <summary>Pen draws the outline; Brush (Fill, FillShape) fills the element's shape.</summary>
    Public Enum DrawObject
        Pen = 0
        Brush = 1
        Fill = Brush
        FillShape = Brush
    End Enum

    Public Enum HandStyle
        Regular
        Arrow
    End Enum

    Public Enum HandMotion
        [Step]
        Sweep
    End Enum

    Public Enum MarkerStyle
        Small
        Regular
        Animated
    End Enum

    Public Enum SymbolStyle
        Numeric
        Classic
    End Enum

End Namespace
