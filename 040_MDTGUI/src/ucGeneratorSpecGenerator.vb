' Provides a generator form of the capacitated spec generator control that only accepts a
' GeneratorSpecGenerator. It binds the generator to a local binding source and passes it to the
' base control. The voltage boxes get shared handlers that revert on Escape and after validation.
' The reactive-voltage box and its label are hidden.
Imports Common.Util
Imports Common.Databinding

Partial Public Class ucGeneratorSpecGenerator
   Inherits ucCapacitatedSpecGenerator

#Region "Properties"

   Protected WithEvents myGenSpecGen As GeneratorSpecGenerator
   <System.ComponentModel.Browsable(False)>
   <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
   Public Overrides Property SpecificationGenerator() As SpecificationGenerator
      Get
         Return myGenSpecGen
      End Get
      Set(ByVal value As SpecificationGenerator)
         ' TryCast yields Nothing for other types and for Nothing itself, so both throw.
         Dim genSpec As GeneratorSpecGenerator = TryCast(value, GeneratorSpecGenerator)

         If genSpec Is Nothing Then
            Throw New ApplicationException(
               "A generator specification generator input control received a specification generator " +
               "instance that is not a generator spec generator.")
         End If
            myGenSpecGen = genSpec
            ' The local binding source is pointed at the generator before the base property is
            ' assigned.
            GeneratorSpecGeneratorBindingSource.DataSource = myGenSpecGen
            MyBase.SpecificationGenerator = myGenSpecGen
      End Set
   End Property

#End Region

#Region "Construction & Destruction"


   Protected Overrides Sub OnLoad(ByVal e As EventArgs)
      MyBase.OnLoad(e)
      ' Attached on each load; the reactive-voltage box receives them even though it is hidden
      ' below.
      AddHandler txtRealVolt.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
      AddHandler txtReactVolt.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
      AddHandler txtRealVolt.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
      AddHandler txtReactVolt.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert

      ' Hide unused controls
      labReactiveVolt.Visible = False
      txtReactVolt.Visible = False
   End Sub


   Public Sub New()
      InitializeComponent()
   End Sub

#End Region

End Class
