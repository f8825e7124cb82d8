Public Class clsOther
    ''' <summary>
    ''' Adds a text column bound to psDataPropertyName. piAlign is a DataGridViewContentAlignment (0: not
    ''' set), piAutoSize a DataGridViewAutoSizeColumnMode (1: none, the width stays). A width below the
    ''' column's minimum, such as 0 for a hidden column, gives the minimum.
    ''' </summary>
    Public Sub addColumn(ByVal pGrid As DataGridView, ByVal psHeader As String, ByVal psDataPropertyName As String, ByVal piWidth As Integer, ByVal piAlign As Integer, ByVal pbVisible As Boolean, ByVal pbReadOnly As Boolean, ByVal piAutoSize As Integer)
        Dim c As New DataGridViewTextBoxColumn With {
            .HeaderText = psHeader,
            .Name = psDataPropertyName,
            .DataPropertyName = psDataPropertyName,
            .Visible = pbVisible,
            .ReadOnly = pbReadOnly,
            .AutoSizeMode = piAutoSize
        }
        c.Width = Math.Max(piWidth, c.MinimumWidth)
        c.DefaultCellStyle.Alignment = piAlign
        pGrid.Columns.Add(c)
    End Sub

    ''' <summary>
    ''' Decrypts a name stored as MariaDB's TO_BASE64(AES_ENCRYPT(name, key)): AES-128-ECB, PKCS7, with
    ''' the key's UTF-8 bytes folded into 16 by XOR.
    ''' </summary>
    Public Function AES_Decrypt(ByVal psText As String, ByVal psKey As String) As String
        Dim key(15) As Byte
        Dim keyBytes = Encoding.UTF8.GetBytes(psKey)
        For i = 0 To keyBytes.Length - 1
            key(i Mod 16) = key(i Mod 16) Xor keyBytes(i)
        Next
        Using aes = System.Security.Cryptography.Aes.Create()
            aes.Mode = CipherMode.ECB
            aes.Padding = PaddingMode.PKCS7
            aes.Key = key
            Dim data = Convert.FromBase64String(psText)
            Return Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function
End Class
