Namespace DB.Executive

    ' The commands of ORASmapDataAdapter (the part of the class that holds them).
    Partial Public Class ORASmapDataAdapter
        Private m_selectCommand As ORASmapCommand
        Private m_insertCommand As ORASmapCommand
        Private m_updateCommand As ORASmapCommand
        Private m_deleteCommand As ORASmapCommand
    End Class

    ''' <summary>
    ''' The user global storage of the catalogue in use: the file dbconfig.ugsdb names. Kill lets
    ''' go of it, so that the next use reads the name of the database then in use.
    ''' </summary>
    Public NotInheritable Class UGS
        Private Shared m_File As String

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property File As String
            Get
                If m_File Is Nothing Then m_File = CStr(If(BaseDB.GetFirstRCEx("select ugsdb from dbconfig"), ""))
                Return m_File
            End Get
        End Property

        Public Shared Sub Kill()
            m_File = Nothing
        End Sub

        ''' <summary>
        ''' Removes the rows of this GUID from cs_def and cs_val_sec.
        ''' </summary>
        Public Shared Sub cs_Remove(ByVal guid As String)
            BaseDB.ExecParams("delete from cs_def where aguid = {0}", guid)
            BaseDB.ExecParams("delete from cs_val_sec where aguid = {0}", guid)
        End Sub

        ''' <summary>
        ''' Removes the rows of fw that belong to the standard of the category with this GUID.
        ''' </summary>
        Public Shared Sub FW_Remove(ByVal guid As String)
            BaseDB.ExecParams("delete from fw where id_norm in (select id_norm from categories where aguid = {0})", guid)
        End Sub

        ''' <summary>
        ''' Removes the rows of bc of the category with this GUID.
        ''' </summary>
        Public Shared Sub BC_Remove(ByVal guid As String)
            BaseDB.ExecParams("delete from bc where CatGUID = {0}", guid)
        End Sub
    End Class

End Namespace
