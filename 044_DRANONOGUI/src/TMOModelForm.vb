Option Explicit On
Option Strict On
Option Infer Off

Imports System.ComponentModel
Imports System.Windows.Forms

Imports Common.Utilities
Imports Common.Xml
Public Class TMOModelForm


#Region "Properties"

    Protected WithEvents myModel As Model

    ''' <summary>
    ''' Swapping the model detaches listeners from the old model first, so handlers never stay on a
    ''' model this form no longer shows.
    ''' </summary>
    Public Overridable Property Model() As Model
        Get
            Return myModel
        End Get
        Set(ByVal value As Model)
            RemoveModelListeners()

            myModel = value

            AddModelListeners()
        End Set
    End Property

#End Region

#Region "Functions - Builders"

    ''' <summary>
    ''' The base returns Nothing, meaning no tester; subclasses override to supply one.
    ''' </summary>
    Public Overridable Function GetModelDataTester(ByVal m As Model) As ModelDataTester
        Return Nothing
    End Function

#End Region

#Region "Event Handlers"

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' The constructor sets myModel without attaching listeners, so they are attached here on
        ' load. Any listeners already attached through the Model property are detached first.
        RemoveModelListeners()
        AddModelListeners()

    End Sub

	Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
		' Listeners are removed while myModel still refers to the model, so overrides can reach it
		' to unhook.
		RemoveModelListeners()
		myModel = Nothing
		MyBase.OnFormClosed(e)
	End Sub

    Protected Overridable Sub AddModelListeners()
    End Sub

    Protected Overridable Sub RemoveModelListeners()
    End Sub

#End Region

#Region "Construction"

	Protected Sub New()
		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub

	''' <summary>
	''' m must not be Nothing; its SystemOfSystems is read for the base constructor.
	''' </summary>
	Protected Sub New(ByVal m As Model, ByVal parent As System.Windows.Forms.Form, _
                        ByVal utils As Utilities)
		MyBase.New(m.SystemOfSystems, parent, utils)

		'Windows Form Designer Required call
		InitializeComponent()

		'Add constructor guts here
		myModel = m

	End Sub

#End Region

End Class
