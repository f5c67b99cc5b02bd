' After each schema update, seeds the database with one XLSImports record that holds an embedded
' Excel file, one ResetObjects record and one SpreadImport record. Each record is created only
' when no record of its type is found. Because the three checks are independent, rerunning the
' update leaves existing records alone and fills only the gaps.
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Updating

Public Class Updater
    Inherits ModuleUpdater

    Public Sub New(ByVal objectSpace As IObjectSpace, ByVal currentDBVersion As Version)
        MyBase.New(objectSpace, currentDBVersion)
    End Sub

    Public Overrides Sub UpdateDatabaseAfterUpdateSchema()
        MyBase.UpdateDatabaseAfterUpdateSchema()

        Dim mXLSFD As FileData
        Dim mXLSIMports As XLSImports
        ' Oid=Oid holds for every stored row, so this returns any XLSImports; False restricts the
        ' search to stored objects rather than unsaved ones.
        mXLSIMports = ObjectSpace.FindObject(Of XLSImports)(CriteriaOperator.Parse("Oid=Oid"), False)
        If (mXLSIMports Is Nothing) Then
            mXLSIMports = ObjectSpace.CreateObject(Of XLSImports)()
            mXLSFD = ObjectSpace.CreateObject(Of FileData)()
            ' The relative path resolves against the process working directory; if the file is
            ' missing, OpenRead throws and the update stops here.
            Using mFileStream As IO.FileStream = IO.File.OpenRead("Excels\XLSImports.xlsx")
                mXLSFD.LoadFromStream("XLSImports.xlsx", mFileStream)
            End Using
            mXLSIMports.XLSFileName = mXLSFD
            mXLSIMports.Save()
        End If

        Dim mUpdate As ResetObjects = ObjectSpace.FindObject(Of ResetObjects)(CriteriaOperator.Parse("Oid=Oid"), False)
        If (mUpdate Is Nothing) Then
            mUpdate = ObjectSpace.CreateObject(Of ResetObjects)()
            mUpdate.Save()
        End If

        Dim mImportSpread As SpreadImport = ObjectSpace.FindObject(Of SpreadImport)(CriteriaOperator.Parse("1=1"))
        If (mImportSpread Is Nothing) Then
            mImportSpread = ObjectSpace.CreateObject(Of SpreadImport)()
            mImportSpread.Save()
        End If
    End Sub
End Class
