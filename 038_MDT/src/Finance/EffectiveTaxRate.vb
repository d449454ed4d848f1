Imports MDT.Finance
Imports Common.Logging

Namespace Finance
	Partial Public Class EffectiveTaxRate
    End Class
End Namespace
