Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>
    ''' Users' menu entries, from the user_menu table.
    ''' </summary>
    Public Class MenuBLL

        ''' <summary>
        ''' The menu entries (column CMENU_UNIQUEID) of one user of one hospital, of module vModule
        ''' and menu type vMenuType. vMenuId narrows them to one entry; an empty vMenuId takes all.
        ''' Menus are kept by user code; vUserName is not part of the key.
        ''' </summary>
        Public Function GetUserMenuData(ByVal vHoCode As String, ByVal vUserCode As String, ByVal vUserName As String, ByVal vModule As String, ByVal vMenuType As String, ByVal vMenuId As String) As DataTable
            Dim dt As New DataTable()
            Using con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
                Dim cmd As New NpgsqlCommand("SELECT cmenu_uniqueid AS ""CMENU_UNIQUEID"" FROM user_menu WHERE ho_code = @hocode AND user_code = @usercode AND module_code = @module AND menu_type = @menutype AND (@menuid = '' OR cmenu_uniqueid = @menuid)", con)
                cmd.Parameters.AddWithValue("hocode", vHoCode)
                cmd.Parameters.AddWithValue("usercode", vUserCode)
                cmd.Parameters.AddWithValue("module", vModule)
                cmd.Parameters.AddWithValue("menutype", vMenuType)
                cmd.Parameters.AddWithValue("menuid", vMenuId)
                Dim da As New NpgsqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
            Return dt
        End Function

    End Class
End Namespace
