Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base

' <summary>
'''  <remarks>Class For CRM Leads Qualification That Will Show  In PopUpView 
''' </remarks>
''' </summary>
'''<date>07 Dec 2009</date>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class CRM_Leads_Qualification
    Inherits DevExpress.Persistent.BaseImpl.BaseObject
    ''' <summary>
    ''' Defaults are set in the constructor rather than AfterConstruction, so they apply to
    ''' every instance: contact and customer ticked, opportunity not ticked.
    ''' </summary>
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
        Contact = True
        Customers = True
        CreateOpportunities = False
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Not stored. The ticked choices live only while the pop-up is open.
    ''' </summary>
    <NonPersistent()>
    Public Property Contact() As Boolean


    <NonPersistent()>
    Public Property Customers() As Boolean


    <NonPersistent()>
    Public Property CreateOpportunities() As Boolean

End Class
