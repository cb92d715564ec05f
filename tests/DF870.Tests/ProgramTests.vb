''' <summary>
''' The program DF870通信ソフト as a user runs it: Form1 created and loaded, under Xvfb.
''' </summary>
Public Class ProgramTests

    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return DirectCast(form.Controls.Find(name, True)(0), T)
    End Function

    <Fact>
    Public Sub Start_OpensWithBaudListGridsAndSettingsFile()
        Dim settings = Path.Combine(Path.GetDirectoryName(GetType(DF870通信ソフト.Form1).Assembly.Location), "設定書き込みファイル.csv")
        File.Delete(settings)
        Using form As New DF870通信ソフト.Form1
            form.Show()
            Application.DoEvents()
            Dim baud = Find(Of ComboBox)(form, "cmbBuadRate")
            Assert.Equal(7, baud.Items.Count)
            Assert.Equal("2400bps", baud.Items(0).ToString())
            Assert.Equal("115200bps", baud.Items(6).ToString())
            Assert.Equal("9600bps", baud.Text)
            Dim personal = Find(Of DataGridView)(form, "FG_Personal")
            Dim data = Find(Of DataGridView)(form, "FG_Data")
            Assert.Equal(4, personal.Rows.Count)
            Assert.Equal(24, data.Rows.Count)
            Assert.Equal("身長", personal.Rows(0).Cells(0).Value)
            Assert.Equal("性別", personal.Rows(3).Cells(0).Value)
            Assert.Equal("体重", data.Rows(0).Cells(0).Value)
            Assert.Equal("水分量", data.Rows(23).Cells(0).Value)
        End Using
        Assert.Equal("設定書込ファイル", File.ReadAllText(settings).Trim())
    End Sub
End Class
