''' <summary>
''' Declares MS Access as the database system through clsSQL.DBSysEnum.
''' </summary>
Module modGlobal

    Public Const conDBSysID As clsSQL.DBSysEnum = clsSQL.DBSysEnum.MSAccess
End Module
