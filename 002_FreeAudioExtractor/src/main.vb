Partial Public Class main
    Public TabDraw As drawGain
    Public ProgressBars() As ProgressBar
    Private _redrawThread As Threading.Thread
    Private _redrawThreadActive As Boolean
    Private _drawRect As xRect
    Private AddMyFileFunction As Boolean
    Public mIsConverting As Boolean = False
    Private mCancelAsked As Boolean = False
    Private mCurrentIdxConverting As Integer = 0
    Private onlyOneConversion As Boolean = False
    Private INVISU As Boolean = False

    ''' <summary>
    ''' InitializeComponent must run first; until it does, every designer control on this form is
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
