' Ties a scheduled activity to a lead and, for meetings, keeps a linked HRPersonEvent in step with
' it. OnSaving creates that event the first time a meeting is saved, assigns it to the current
' user's HRPerson, and then copies the activity's schedule fields onto it on every save.
' OnDeleting removes the linked event along with the activity. ImageType picks a list icon from
' the event type.
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Utils

<DefaultClassOptions, NavigationItem(false), CreatableItem(false)> _
Public Class CRMEstate_Leads_Activity
	Inherits MySchedule

	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub

	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub

	Protected Overrides Sub OnSaving()
		MyBase.OnSaving()
		' Only meetings are copied. For any other event type, HRPersonEvent is left as it is, even
		' if it already exists.
		If EventType = eEventType.eMeeting Then
			If HRPersonEvent Is Nothing Then
				' This writes the backing field directly, so SetPropertyValue is not involved. The
				' current user's HRPerson is added as a resource only here, when the event is
				' created, so later saves do not add it again.
				_HRPersonEvent = New HRPersonEvent(Session)
				Dim HRPerson_Temp As HRPerson = Session.FindObject(Of HRPerson)(CriteriaOperator.Parse("User.Oid=?", SecuritySystem.CurrentUser.oid))
				_HRPersonEvent.Resources.Add(HRPerson_Temp)
			End If
			' These values are copied on every save of a meeting, so edits to the activity reach
			' the event.
			_HRPersonEvent.Subject = Subject
			_HRPersonEvent.StartOn = StartOn
			_HRPersonEvent.EndOn = EndOn
			_HRPersonEvent.Status = Status
			_HRPersonEvent.Type = [Type]
			_HRPersonEvent.Save()
		End If
	End Sub

	Protected Overrides Sub OnDeleting()
		MyBase.OnDeleting()
		' The linked event is deleted in the same session, so it goes away when the activity's
		' deletion is committed.
		If HRPersonEvent IsNot Nothing Then
			Session.Delete(HRPersonEvent)
		End If
	End Sub

	Private _CRMEstate_Leads As CRMEstate_Leads
	<Association("CRMEstate_Leads-CRMEstate_Leads_Activity", GetType(CRMEstate_Leads))> _
	Public Property CRMEstate_Leads() As CRMEstate_Leads
		Get
			Return _CRMEstate_Leads
		End Get
		Set(value As CRMEstate_Leads)
			SetPropertyValue("CRMEstate_Leads", _CRMEstate_Leads, value)
		End Set
	End Property

	Private _HRPersonEvent As HRPersonEvent
	<Browsable(False)> _
	Public Property HRPersonEvent() As HRPersonEvent
		Get
			Return _HRPersonEvent
		End Get
		Set(value As HRPersonEvent)
			SetPropertyValue("HRPersonEvent", _HRPersonEvent, value)
		End Set
	End Property

	<VisibleInDetailView(False)> _
	Public ReadOnly Property ImageType() As System.Drawing.Image
		Get
			' Each known event type maps to a named image, and any other type gives no icon.
			Select Case EventType
				Case eEventType.eAlert : Return ImageLoader.Instance.GetImageInfo("bell").Image
				Case eEventType.eEMailIn : Return ImageLoader.Instance.GetImageInfo("mail_into").Image
				Case eEventType.eEmailOut : Return ImageLoader.Instance.GetImageInfo("mail_out").Image
				Case eEventType.eMeeting : Return ImageLoader.Instance.GetImageInfo("calendar").Image
				Case eEventType.ePhoneConversation : Return ImageLoader.Instance.GetImageInfo("mobilephone1").Image
				Case Else : Return Nothing
			End Select
		End Get
	End Property

End Class
