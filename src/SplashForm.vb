''' <summary>
''' This class is used to display progress of processing.
''' </summary>
Public NotInheritable Class SplashForm
    Inherits Form
#Region "Variables"
    ''' <summary>
    ''' Determines how many items has been processed at the time.
    ''' </summary>
    Private _progress As Integer
    ''' <summary>
    ''' Contains a picture used as dialog background.
    ''' </summary>
    Private ReadOnly _background As Image
#End Region

    Public Sub New()
        InitializeComponent()
        ShowInTaskbar = False
        ' Retrieve background from an assembly resources.
        _background = New Bitmap(Reflection.Assembly.GetEntryAssembly().GetManifestResourceStream("EnhanceMy8.bwf.png"))
        ' Translate form title and form caption.
        Text = String.Format(Localizator.SG.Tr("2094", 1174) + "{0}", "")
        titleLabel.Text = String.Format(Localizator.SG.Tr("2094", 1175), "Enhanc2eMy", "{0}")
        ' Ignore IllegalCrossThreadCalls.
        CheckForIllegalCrossThreadCalls = False
    End Sub

    ''' <summary>
    ''' Shows progress form as dialog with specified parent form while the action runs, and closes it when the action is complete.
    ''' </summary>
    Public Sub ShowWhile(ByVal parentForm As Form, ByVal work As Action)
        Dim workAction As Action = Sub()
                                       Try
                                           work.Invoke()
                                       Catch ex As Exception
                                           Invoke(New MethodInvoker(AddressOf Close))
                                           parentForm.Invoke(New MethodInvoker(Sub()
                                                                                    ErrorReporter.Report("2094", ex)
                                                                                End Sub))
                                       End Try
                                   End Sub
        AddHandler Me.Shown, Sub(sender As Object, e As EventArgs)
                                 workAction.BeginInvoke(AddressOf OnWorkCompleted, Nothing)
                             End Sub
        ShowDialog(parentForm)
    End Sub

    ''' <summary>
    ''' Called when action passed by ShowWhile is complete.
    ''' </summary>
    Private Sub OnWorkCompleted(ByVal result As IAsyncResult)
        ' Close dialog on the form's thread.
        If Not IsDisposed AndAlso Not Disposing Then
            If InvokeRequired Then
                Invoke(New MethodInvoker(Sub()
                                             OnWorkCompleted(result)
                                         End Sub))
            Else
                ' NOTE: This must be called on same thread as form is running.
                If Visible Then
                    Close()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws background image.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        e.Graphics.DrawImage(_background, 0, 0)
    End Sub

    ''' <summary>
    ''' Gets or sets progress value displayed in progress form.
    ''' </summary>
    Public Property Progress As Integer
        Set(value As Integer)
            Console.WriteLine("Progress: {0}", value)
            _progress = value
            ' Progress to desired value.
            progressBar.Value = value
            ' Force values to be accepted.
            Application.DoEvents()
        End Set
        Get
            Return _progress
        End Get
    End Property
End Class
