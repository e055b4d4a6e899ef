Partial Class OptionsPanel

    ''' <summary>
    ''' Reads the text of spin_edit_timeout. Text that is not an integer makes Convert.ToInt32
    ''' throw.
    ''' </summary>
    Friend Property MaxRows() As Integer
        Get
            Return System.Convert.ToInt32(Me.spin_edit_timeout.Text.Trim)
        End Get
        Set(ByVal Value As Integer)
            Me.spin_edit_timeout.Text = System.Convert.ToString(Value)
        End Set
    End Property

    ''' <summary>
    ''' Seconds in track_bar_interval converted to milliseconds. For example, "5" gives 5000, and
    ''' setting 5000 writes "5".
    ''' </summary>
    Friend Property TimeoutMilliseconds() As Integer
        Get
            Return System.Convert.ToInt32(Me.track_bar_interval.Text.Trim) * 1000
        End Get
        Set(ByVal Value As Integer)
            Me.track_bar_interval.Text = System.Convert.ToString(Value \ 1000)
        End Set
    End Property
    ''' <summary>
    ''' Returns only 0 (not side by side) or 1. Setting any nonzero value selects side by side, so 2
    ''' reads back as 1.
    ''' </summary>
    Friend Property ModeChoice() As Integer
        Get
            If Me.radio_button_psql_result_display_type_doesnt_side_by_side.Checked = True Then
                Return 0
            Else
                Return 1
            End If
        End Get
        Set(ByVal Value As Integer)
            If Value = 0 Then
                Me.radio_button_psql_result_display_type_doesnt_side_by_side.Checked = True
            Else
                Me.radio_button_psql_result_display_type_is_side_by_side.Checked = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Returns only 4 (box checked) or 3. Setting any value other than 4 clears the box, so it
    ''' reads back as 3.
    ''' </summary>
    Friend Property LevelCode() As Integer
        Get
            If Me.chkPreserveCaseInPSQL.Checked = True Then
                Return 4
            Else
                Return 3
            End If
        End Get
        Set(ByVal Value As Integer)
            If Value = 4 Then
                Me.chkPreserveCaseInPSQL.Checked = True
            Else
                Me.chkPreserveCaseInPSQL.Checked = False
            End If
        End Set
    End Property

    Friend Sub New()
        MyBase.New()
        Me.InitializeComponent()

    End Sub
End Class
