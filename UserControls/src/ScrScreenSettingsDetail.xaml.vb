Imports System.Windows.Threading

Partial Class ScrScreenSettingsDetail
    
End Class
