' A plain stand-in for ADOX (Microsoft ADO Ext. for DDL and Security), which can't be had here.
' It holds only Catalog.Create, which SDKDatabase calls to make a new Access file. No Jet/Access engine
' exists on this machine, so Create fails with a clear message.

Namespace ADOX

    Public Class Catalog
        Public Function Create(connectString As String) As Object
            Throw New InvalidOperationException("No Access (Jet) engine exists here: this is a plain stand-in for ADOX; no Access database can be created.")
        End Function
    End Class

End Namespace
