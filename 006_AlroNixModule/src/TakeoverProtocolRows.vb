' Persistent row of a takeover protocol. Each row belongs to one TakeoverProtocolHeader through
' the TakeOverProtocol association and points to an Installation and a UniqueObjects; AddRows
' fills a row from its header and saves it.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

''' <summary>
''' Hidden from navigation and not creatable from the UI, so rows are filled in code such as
''' AddRows.
''' </summary>
<DefaultClassOptions> _
<NavigationItem(False)> _
<CreatableItem(False)> _
    Public Class TakeoverProtocolRows
        Inherits BaseObject
        Public Sub New(session As Session)
            MyBase.New(session)

        End Sub
        Private _Installation As Installation
        Public Property Installation() As Installation
            Get
                Return _Installation
            End Get
            Set(value As Installation)
                SetPropertyValue("Installation", _Installation, value)
            End Set
        End Property
        Private _UniqueObjects As UniqueObjects
        Public Property UniqueObjects() As UniqueObjects
            Get
                Return _UniqueObjects
            End Get
            Set(value As UniqueObjects)
                SetPropertyValue("UniqueObjects", _UniqueObjects, value)
            End Set
        End Property
        
        
       
        Private _ProtocolHeader As TakeoverProtocolHeader
        ''' <summary>
        ''' The association name must match the collection end on TakeoverProtocolHeader for XPO to
        ''' pair the two sides.
        ''' </summary>
        <Association("TakeOverProtocol", GetType(TakeoverProtocolHeader))> _
        Public Property TakeoverProtocolHeader() As TakeoverProtocolHeader
            Get
                Return _ProtocolHeader
            End Get
            Set(value As TakeoverProtocolHeader)
                SetPropertyValue("TakeoverProtocolHeader", _ProtocolHeader, value)
            End Set
        End Property
        Public Sub AddRows(_TakeoverProtocolHeader As TakeoverProtocolHeader)
            ' The header must be set first, since the next two lines read through
            ' Me.TakeoverProtocolHeader; a Nothing argument throws there.
            Me.TakeoverProtocolHeader = _TakeoverProtocolHeader
            Me.Installation = Me.TakeoverProtocolHeader.row_Installation
            Me.UniqueObjects = Me.TakeoverProtocolHeader.row_UniqueObjects

            Save()
        End Sub
    End Class
