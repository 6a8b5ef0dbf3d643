' Keeps one shared default instance of this form, which is created on first DefInstance access or
' adopted when the form is the entry point's declaring type.
Option Strict Off
Option Explicit On

Partial Friend Class frmPictures
	Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			' The flag is true only while the DefInstance getter constructs the form, so that
			' construction registers itself.
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As frmPictures
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As frmPictures
		Get
			' A disposed form is replaced with a fresh one, so closing it never leaves a dead
			' default.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New frmPictures
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region
End Class
