' Stand-in for the maker's clsLicense library: the customer and product an installation recorded
' under HKLM\SOFTWARE\WorkbookLinkTracer, empty where absent.
Imports Microsoft.Win32

Namespace clsLicense

    Public Class License
        Public ReadOnly Property CustomerName As String
            Get
                Return ReadValue("CustomerName")
            End Get
        End Property

        Public ReadOnly Property CustomerID As String
            Get
                Return ReadValue("CustomerID")
            End Get
        End Property

        Public ReadOnly Property ProductName As String
            Get
                Return ReadValue("ProductName")
            End Get
        End Property

        Public ReadOnly Property ProductID As String
            Get
                Return ReadValue("ProductID")
            End Get
        End Property

        Public ReadOnly Property CopyID As String
            Get
                Return ReadValue("CopyID")
            End Get
        End Property

        Private Function ReadValue(ByVal name As String) As String
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\WorkbookLinkTracer", False)
                If key Is Nothing Then Return ""
                Return CStr(key.GetValue(name, ""))
            End Using
        End Function
    End Class

End Namespace
