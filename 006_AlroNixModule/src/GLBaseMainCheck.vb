' Holds an alert text and an alert count as an in-memory object; the constructor sets the count to
' zero.
Imports System
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Xpo.DB.Helpers


''' <summary>
''' NonPersistent means XPO creates no table for this class, so its values exist only while the
''' instance does.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<NonPersistent()> _
   Public Class GLBaseMainCheck
       Inherits BaseObject

	Sub New(ByVal session As Session) 
		MyBase.New(session)
           AlartCount = 0
       End Sub
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub


       Public Property AlertString() As String

       Public Property AlartCount() As Long

   End Class
