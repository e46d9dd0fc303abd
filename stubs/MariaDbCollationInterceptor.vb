' Stand-in: makes MySql.Data 6.9.5 (EF6's MySQL provider) talk to MariaDB, which replaces SQL Server
' here. It is named in the connection string's CommandInterceptors=. MariaDB lists collations with a
' NULL id and names utf8 "utf8mb3"; both break the driver's SHOW COLLATION, so that query is answered
' from information_schema instead.
Imports MySql.Data.MySqlClient

Public Class MariaDbCollationInterceptor
    Inherits BaseCommandInterceptor

    Public Overrides Function ExecuteReader(ByVal sql As String, ByVal behavior As System.Data.CommandBehavior,
                                            ByRef returnValue As MySqlDataReader) As Boolean
        If Not sql.Trim.Equals("SHOW COLLATION", StringComparison.OrdinalIgnoreCase) Then Return False
        returnValue = New MySqlCommand("SELECT ID AS Id, IF(CHARACTER_SET_NAME='utf8mb3','utf8',CHARACTER_SET_NAME) AS Charset " &
                                       "FROM information_schema.COLLATIONS WHERE ID IS NOT NULL", ActiveConnection).ExecuteReader(behavior)
        Return True
    End Function
End Class
