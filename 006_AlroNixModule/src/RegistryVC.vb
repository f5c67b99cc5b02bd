' Partial class declaring a view controller's designer-generated construction and disposal, its
' action fields, a selection list and three events. The container constructor runs the
' parameterless constructor first and then registers the controller with the container. Dispose
' releases the designer components before handing off to the base class.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Actions
Imports AlroNix.Module.CRM
Imports AlroNix.Module.Controllers
Imports AlroNix.Module.Functions
Imports AlroNix.Module.Utils
Imports DevExpress.Data.Filtering
Imports AlroNix.Module.BusinessObjects
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports AlroNix.Module.Invoices
Imports AlroNix.Module.Registries
Imports AlroNix.Module.SalesInvoices
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.SystemModule
Imports AlroNix.Module.Payroll
Imports AlroNix.Module.Workflows
Imports DevExpress.ExpressApp.Kpi

Partial Class RegistryVC
    Inherits ViewController

#Region " Designer generated code "

    'Variabila ceruta de Component Designer
    Private components As IContainer

    'NOTA: urmatoare procedura este ceruta de Windows Form Designer
    'Poate fi modificata folosind Windows Form Designer.  
    'Nu o modificati in Editorul de cod.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' MyClass.New calls this class's own parameterless constructor, so its initialization is
        ' finished before the controller is added to the container, which can then dispose it
        ' together with its other components.
        MyClass.New()

        'Necesar pentru Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on explicit disposal (disposing True). The Nothing check
        ' covers a controller whose designer never assigned a container.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Base disposal runs last and in both cases, after this class has released what it owns.
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' WithEvents lets Handles clauses bind directly to these actions' events. Simple actions
    ''' execute at once.
    ''' </summary>
    Friend WithEvents aGenerateCOC As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aRegistryStorno As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCreateTechnicalContractFromRegistry As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCreateContractsRowsfromControllingRows As DevExpress.ExpressApp.Actions.SimpleAction
    ''' <summary>
    ''' Popup window show actions, from here through the field list, open a window before executing.
    ''' </summary>
    Friend WithEvents aDocumentSentBack As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCreateReInvoiceContractRow As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aBankDivideRegistry As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aBankMergeRegistry As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aImportInvoiceAdvances As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aImportICInvoice As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aRegistrySetVATandNextStep As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aPCICheck_RegistryHeader As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aRegistrySetTemplate As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aDocumentReturnfromSendBack As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aRegistryTaskGroupGotoNextStepWithGLAccount As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aViewPCIDW_RegistryHeader As DevExpress.ExpressApp.Actions.SimpleAction

    ' Campurile de mai jos sunt utilizate in MakeSelection, SetArray, GetRecord cat si in
    '   celelalte functii care le completeazaa
    Protected selection_RegistryVC As ArrayList ' Array de Hashtable-uri cu id-urile din pozitiile selectate

    ''' <summary>
    ''' Only code inside this class can raise these events; listeners attach through AddHandler or
    ''' Handles, and each delegate type fixes the arguments passed.
    ''' </summary>
    Public Event InitWork As InitWorkEventHandler
    Public Event DoWork As DoWorkEventHandler
    Public Event FinalWork As FinalWorkEventHandler

End Class
