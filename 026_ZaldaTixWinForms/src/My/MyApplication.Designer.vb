Option Strict On
Option Explicit On


Namespace My
    
    Partial Friend Class MyApplication
        ' The constructor, with this application's settings, is in MyApplication.vb.
    End Class
End Namespace
