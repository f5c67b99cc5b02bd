' Persistent Intrastat document header that owns a collection of IntrastatRows and refers to an
' IntrastatParameters object. On its first save, OnSaving stamps the creating user and the
' creation time. It also draws a document number from the parameters' number generator whenever
' none is set. Appearance rules disable the number and both audit fields in views, so users cannot
' edit them there.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraPivotGrid.Preview
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' The criteria 1=1 is always true, so each of these rules disables its target item for every
''' object in every state.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
<Appearance("IntrastatHeader - Disable DocumentNumber", AppearanceItemType.ViewItem, "1=1", TargetItems:="DocumentNumber", Enabled:=False)>
<Appearance("IntrastatHeader - Disable ObjectCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)>
<Appearance("IntrastatHeader - Disable UserCreate", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)>
Public Class IntrastatHeader
  Inherits DevExpress.Persistent.BaseImpl.BaseObject

  Public Sub New(session As Session)
    MyBase.New(session)
  End Sub
  Public Overrides Sub AfterConstruction()
    MyBase.AfterConstruction()
  End Sub
  Protected Overrides Sub OnSaving()
    MyBase.OnSaving()

    ' The stamps are set only while the object is new; this method leaves ObjectCreated and
    ' UserCreated untouched on later saves.
    If Session.IsNewObject(Me) Then
      ' The creation time comes from GeneralFunction.GetSQLTime, called with this object's
      ' session.
      Me.ObjectCreated = GeneralFunction.GetSQLTime(Session)
      ' The current user is looked up again by key in this session, so the stored reference
      ' belongs to the same session as this header.
      Me.UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
    End If

    ' A number is generated only when DocumentNumber is null or empty, so an existing number is
    ' kept. This step reads IntrastatParameters and its NumberGenerator; the required-field rule
    ' below enforces IntrastatParameters in the Save context.
    If String.IsNullOrEmpty(Me.DocumentNumber) Then Me.DocumentNumber = Me.IntrastatParameters.NumberGenerator.GetNewNumber(Me.IntrastatParameters.NumberGenerator, "", "")
  End Sub

  Private _IntrastatParameters As IntrastatParameters
  <DevExpress.Persistent.Validation.RuleRequiredFieldAttribute("IntrastatHeader - IntrastatParameters", DefaultContexts.Save)>
  Public Property IntrastatParameters As IntrastatParameters
    Get
      Return _IntrastatParameters
    End Get
    Set(ByVal value As IntrastatParameters)
      SetPropertyValue("IntrastatParameters", _IntrastatParameters, value)
    End Set
  End Property

  Private _UserCreated As DevExpress.Persistent.BaseImpl.User
  ''' <summary>
  ''' NonCloneable keeps the audit fields out of copies, so a cloned header is still new and gets
  ''' its own stamps in OnSaving.
  ''' </summary>
  <NonCloneable>
  Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
    Get
      Return _UserCreated
    End Get
    Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
      SetPropertyValue("UserCreated", _UserCreated, value)
    End Set
  End Property

  Private _ObjectCreated As DateTime
  <NonCloneable>
  Public Property ObjectCreated() As DateTime
    Get
      Return _ObjectCreated
    End Get
    Set(ByVal value As DateTime)
      SetPropertyValue("ObjectCreated", _ObjectCreated, value)
    End Set
  End Property

  Private _DateExecution As DateTime
  Public Property DateExecution() As DateTime
    Get
      Return _DateExecution
    End Get
    Set(ByVal value As DateTime)
      SetPropertyValue("DateExecution", _DateExecution, value)
    End Set
  End Property

  Private _DocumentNumber As String
  Public Property DocumentNumber() As String
    Get
      Return _DocumentNumber
    End Get
    Set(ByVal value As String)
      SetPropertyValue("DocumentNumber", _DocumentNumber, value)
    End Set
  End Property

  Private _DocumentFile As DevExpress.Persistent.BaseImpl.FileData
  Public Property DocumentFile() As DevExpress.Persistent.BaseImpl.FileData
    Get
      Return _DocumentFile
    End Get
    Set(ByVal value As DevExpress.Persistent.BaseImpl.FileData)
      SetPropertyValue("DocumentFile", _DocumentFile, value)
    End Set
  End Property

  ''' <summary>
  ''' This is the many side of the IntrastatHeader - IntrastatRows association and is hidden in list
  ''' views. GetCollection returns the XPO-managed collection for this header.
  ''' </summary>
  <Association("IntrastatHeader - IntrastatRows", GetType(IntrastatRows)), VisibleInListView(False)>
  Public ReadOnly Property IntrastatRows As XPCollection(Of IntrastatRows)
    Get
      Return GetCollection(Of IntrastatRows)("IntrastatRows")
    End Get
  End Property

End Class
