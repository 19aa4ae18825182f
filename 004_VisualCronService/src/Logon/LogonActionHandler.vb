Namespace Logon
	Friend Class LogonActionHandler
		Inherits RenderableComponent

		Public Sub New()
		End Sub

		Shared Sub New()
		End Sub

		Protected Overrides Sub InitializeControls()
			Me.ControlTable.AddControl(1709, "Static")
			Me.ControlTable.AddControl(2406, "Static")
			Me.ControlTable.AddControl(1, "Button")
			Me.ControlTable.AddControl(2, "Button")
		End Sub

		Public Overrides Function TryHandleAction(ByVal hInteractiveLogon As IntPtr, ByVal [in] As LogonSession, ByRef actionDone As InteractiveLogonComponent.CInteractiveLogonComponent.EActionDone) As Boolean
			' Always presses control 2, one of the two registered Buttons, whatever the labels
			' show, and reports Canceled while returning False.
			RenderableComponent.PressButton(hInteractiveLogon, 2)
			actionDone = InteractiveLogonComponent.CInteractiveLogonComponent.EActionDone.Canceled
			Return False
		End Function
	End Class
End Namespace
