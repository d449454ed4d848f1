Imports MDT.Finance
Imports Common.Logging

Namespace Finance
	Partial Public Class SalesTax
    End Class

	Partial Public Class BadSalesTaxKey
    End Class
End Namespace
