Namespace ClsWebInventory

    ''' <summary>
    ''' A value and text pair for a list control; Status fills it with a document status code and
    ''' its English label.
    ''' </summary>
    Public Class ListItem_Data
        Public Value As Integer
        Public Text As String
    End Class

    ''' <summary>
    ''' Same shape as ListItem_Data, used by the date lists that Shops.DropDownListDate builds.
    ''' </summary>
    Public Class DropDownListDate_Data
        Public Value As Integer
        Public Text As String
    End Class

    ''' <summary>
    ''' InventoryDefault fills this from the inventory table, so ShopID, ShopCode and ShopName hold
    ''' an inventory's ID, code and name.
    ''' </summary>
    Public Class Shop_Data
        Public ShopID As Integer
        Public ShopCode As String
        Public ShopName As String
    End Class

    Public Class Staff_Data
        Public StaffFirstName As String
        Public StaffLastName As String
    End Class

    Public Class Documents
        ' The button disables itself when clicked, so that it posts back once
        Public Shared Sub ClickOnceButton(ByVal page As System.Web.UI.Page, ByVal button As System.Web.UI.HtmlControls.HtmlButton)
            ' Assigning replaces any onclick handler already set on the button rather than adding
            ' to it.
            button.Attributes("onclick") = "this.disabled=true;"
        End Sub

        ''' <summary>
        ''' The codes are the same numbers as the STATUS_ constants of POSInventoryPOROModule, with
        ''' 99 for Cancelled. The two arrays are paired by index, so a new status must go into both
        ''' at the same position.
        ''' </summary>
        Public Shared Function Status(ByVal langID As Integer) As List(Of ListItem_Data)
            Dim values() As Integer = {0, 1, 2, 3, 4, 99}
            Dim texts() As String = {"Draft", "Saved", "Approved", "Partly Received", "Fully Received", "Cancelled"}
            Dim result As New List(Of ListItem_Data)
            For i = 0 To values.Length - 1
                result.Add(New ListItem_Data With {.Value = values(i), .Text = texts(i)})
            Next
            Return result
        End Function
    End Class

    Public Class Shops
        ' The inventories of the program
        Public Shared Function InventoryDefault(ByVal db As POSMySQL.POSControl.CDBUtil, ByVal cnn As MySql.Data.MySqlClient.MySqlConnection, ByVal staffRoleID As Integer, ByVal shopList As List(Of Shop_Data), ByRef errorText As String) As Boolean
            ' Rows are appended to the caller's list rather than replacing its content. On any
            ' exception errorText gets the message and False is returned, and rows read before the
            ' failure stay in the list.
            Try
                Using cmd As New MySql.Data.MySqlClient.MySqlCommand("SELECT InventoryID, InventoryCode, InventoryName FROM inventory ORDER BY InventoryID", cnn)
                    Using reader = cmd.ExecuteReader()
                        While reader.Read()
                            ' GetString throws on a NULL code or name, and the Catch turns that
                            ' into a False result.
                            shopList.Add(New Shop_Data With {.ShopID = reader.GetInt32(0), .ShopCode = reader.GetString(1), .ShopName = reader.GetString(2)})
                        End While
                    End Using
                End Using
                Return True
            Catch ex As Exception
                errorText = ex.Message
                Return False
            End Try
        End Function

        Public Class DropDownListDate
            ''' <summary>
            ''' The range is inclusive, so it gives last - first + 1 items, and none when first is
            ''' greater than last; text maps each value to its label.
            ''' </summary>
            Private Shared Function Items(ByVal first As Integer, ByVal last As Integer, ByVal text As Func(Of Integer, String)) As List(Of DropDownListDate_Data)
                Dim result As New List(Of DropDownListDate_Data)
                For i = first To last
                    result.Add(New DropDownListDate_Data With {.Value = i, .Text = text(i)})
                Next
                Return result
            End Function

            Public Shared Function Year(ByVal langID As Integer, ByVal yearsBefore As Integer, ByVal yearsAfter As Integer) As List(Of DropDownListDate_Data)
                ' With yearsBefore 1 and yearsAfter 2 this gives four entries, from the current
                ' year minus 1 to the current year plus 2, and each value equals its year.
                Return Items(Now.Year - yearsBefore, Now.Year + yearsAfter, Function(i) i.ToString())
            End Function

            Public Shared Function Month(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                ' Month names come from the en-US culture, with value 1 for January through 12 for
                ' December.
                Return Items(1, 12, Function(i) System.Globalization.CultureInfo.GetCultureInfo("en-US").DateTimeFormat.GetMonthName(i))
            End Function

            Public Shared Function Day(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                ' The list is always 1 to 31 whatever the month, so values picked here can name a
                ' day the month does not have, such as 31 with month 2.
                Return Items(1, 31, Function(i) i.ToString())
            End Function
        End Class
    End Class

    Public Class InventoryUtil
        ' The item's text, or the default where the list is shorter
        Public Shared Function GetLangText(ByVal list As List(Of pRoMiSeLanguage.Language_Data), ByVal index As Integer, ByVal defaultText As String) As String
            ' An index past the end yields defaultText, and so does any index on an empty list;
            ' the index must not be negative.
            If index < list.Count Then
                Return list(index).Lang
            End If
            Return defaultText
        End Function
    End Class

    Public Class Staffs
        ''' <summary>
        ''' staffData is filled in place. When no row matches, errorText is set and False is
        ''' returned. Database errors are not caught here, so they reach the caller instead of
        ''' errorText.
        ''' </summary>
        Public Shared Function StaffInfo(ByVal db As POSMySQL.POSControl.CDBUtil, ByVal cnn As MySql.Data.MySqlClient.MySqlConnection, ByVal staffID As Integer, ByVal staffData As Staff_Data, ByRef errorText As String) As Boolean
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand("SELECT StaffFirstName, StaffLastName FROM staffs WHERE StaffID = @staffID", cnn)
                cmd.Parameters.AddWithValue("@staffID", staffID)
                Using reader = cmd.ExecuteReader()
                    If reader.Read() Then
                        staffData.StaffFirstName = reader.GetString(0)
                        staffData.StaffLastName = reader.GetString(1)
                        Return True
                    End If
                End Using
            End Using
            errorText = "Staff not found"
            Return False
        End Function
    End Class

End Namespace
