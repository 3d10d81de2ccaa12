Partial Public Class ViewFiles

    '''<summary>
    '''resultFiles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected resultFiles As Global.System.Data.SqlClient.SqlDataReader

    '''<summary>
    '''resultDirs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected resultDirs As Global.System.Data.SqlClient.SqlDataReader

End Class
