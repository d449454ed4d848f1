Namespace My.Resources

	<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"), _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
	 Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
	Friend Module Resources

		Private resourceMan As Global.System.Resources.ResourceManager

		Private resourceCulture As Global.System.Globalization.CultureInfo

		<Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
		Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
			Get
				If Object.ReferenceEquals(resourceMan, Nothing) Then
					Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("DRANONO.Resources", GetType(Resources).Assembly)
					resourceMan = temp
				End If
				Return resourceMan
			End Get
		End Property

		<Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
		Friend Property Culture() As Global.System.Globalization.CultureInfo
			Get
				Return resourceCulture
			End Get
			Set(ByVal value As Global.System.Globalization.CultureInfo)
				resourceCulture = value
			End Set
		End Property

		Friend ReadOnly Property CopyHS() As System.Drawing.Bitmap
			Get
				Dim obj As Object = ResourceManager.GetObject("CopyHS", resourceCulture)
				Return CType(obj, System.Drawing.Bitmap)
			End Get
		End Property

		Friend ReadOnly Property DataContainer_MoveNextHS() As System.Drawing.Bitmap
			Get
				Dim obj As Object = ResourceManager.GetObject("DataContainer_MoveNextHS", resourceCulture)
				Return CType(obj, System.Drawing.Bitmap)
			End Get
		End Property

		Friend ReadOnly Property DataContainer_MovePreviousHS() As System.Drawing.Bitmap
			Get
				Dim obj As Object = ResourceManager.GetObject("DataContainer_MovePreviousHS", resourceCulture)
				Return CType(obj, System.Drawing.Bitmap)
			End Get
		End Property

		Friend ReadOnly Property PrintHS() As System.Drawing.Bitmap
			Get
				Dim obj As Object = ResourceManager.GetObject("PrintHS", resourceCulture)
				Return CType(obj, System.Drawing.Bitmap)
			End Get
		End Property

		Friend ReadOnly Property PrintPreviewHS() As System.Drawing.Bitmap
			Get
				Dim obj As Object = ResourceManager.GetObject("PrintPreviewHS", resourceCulture)
				Return CType(obj, System.Drawing.Bitmap)
			End Get
		End Property
	End Module
End Namespace
