Imports InteractiveLogonComponent

Namespace LogonTiles
Friend Class LogonTileProvider
	Inherits SK6weItO04voC1SdqV.CredentialProviderBase

	Protected Overrides Sub SetLabelTexts()
		FwU689P5N.MUQc6NaE2(1601, TextDecoder.ep("UwB0AGEAdABpAGMA"))
		FwU689P5N.MUQc6NaE2(1, TextDecoder.ep("QgB1AHQAdABvAG4A"))
	End Sub

    Public Overrides Function PogwaMy4N4(hWndParent As IntPtr, strMessageW As wuLsTTcZSb0xwnmZ3qs.LogonContext, ByRef enumActionDone As CInteractiveLogonComponent.EActionDone) As Boolean
        KmxIgsQ3l(hWndParent, 1)
        enumActionDone = CInteractiveLogonComponent.EActionDone.Canceled
        Return False
    End Function
End Class
End Namespace
