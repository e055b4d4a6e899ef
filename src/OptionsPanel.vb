Partial Class OptionsPanel

    ''' <summary>
    ''' Reads the text of txtMaxPoints. Text that is not an integer makes Convert.ToInt32
    ''' throw.
    ''' </summary>
    Friend Property MaxPoints() As Integer
        Get
            Return System.Convert.ToInt32(Me.txtMaxPoints.Text.Trim)
        End Get
        Set(ByVal Value As Integer)
            Me.txtMaxPoints.Text = System.Convert.ToString(Value)
        End Set
    End Property

    ''' <summary>
    ''' Seconds in txtInterval converted to milliseconds. For example, "5" gives 5000, and
    ''' setting 5000 writes "5".
    ''' </summary>
    Friend Property RefreshInterval() As Integer
        Get
            Return System.Convert.ToInt32(Me.txtInterval.Text.Trim) * 1000
        End Get
        Set(ByVal Value As Integer)
            Me.txtInterval.Text = System.Convert.ToString(Value \ 1000)
        End Set
    End Property
    ''' <summary>
    ''' Returns only 0 (time series) or 1 (latest). Setting any nonzero value selects latest, so 2
    ''' reads back as 1.
    ''' </summary>
    Friend Property ViewType() As Integer
        Get
            If Me.rdoTimeSeries.Checked = True Then
                Return 0
            Else
                Return 1
            End If
        End Get
        Set(ByVal Value As Integer)
            If Value = 0 Then
                Me.rdoTimeSeries.Checked = True
            Else
                Me.rdoLatest.Checked = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Returns only SmoothingMode.AntiAlias (box checked) or SmoothingMode.None. Setting any other
    ''' value clears the box, so it reads back as None.
    ''' </summary>
    Friend Property SmoothingLevel() As Integer
        Get
            If Me.chkAntiAlias.Checked = True Then
                Return Drawing2D.SmoothingMode.AntiAlias
            Else
                Return Drawing2D.SmoothingMode.None
            End If
        End Get
        Set(ByVal Value As Integer)
            If Value = Drawing2D.SmoothingMode.AntiAlias Then
                Me.chkAntiAlias.Checked = True
            Else
                Me.chkAntiAlias.Checked = False
            End If
        End Set
    End Property

    Friend Sub New()
        MyBase.New()
        Me.InitializeComponent()

    End Sub
End Class
