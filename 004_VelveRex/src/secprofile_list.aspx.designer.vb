Partial Public Class secprofile_list
End Class
