' Status window that hides itself when OK is clicked and keeps one shared default instance, which
' DefInstance creates on demand and recreates once the previous one is disposed.
Option Strict Off
Option Explicit On
Friend Class frmStatus
	Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                Try
                    ' A form built directly becomes the default instance only when its class is
                    ' the entry-point type; reflection failures are swallowed.
                    If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
                        m_vb6FormDefInstance = Me
                    End If
                Catch
                End Try
            End If
        End If
        InitializeComponent()
    End Sub

#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As frmStatus
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As frmStatus
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New frmStatus()
                m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmStatus)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 

    Private Sub btnDownload_Click()
    End Sub

    Private Sub btnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOk.Click
        ' Hiding rather than closing keeps the form undisposed, so DefInstance returns it again.
        Me.Hide()
    End Sub

    Private Sub Text1_Change()
    End Sub
End Class
