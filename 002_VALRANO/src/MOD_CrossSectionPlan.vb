Module MOD_CrossSectionPlan
    Public Class CrossSectionPlan
    End Class
End Module
