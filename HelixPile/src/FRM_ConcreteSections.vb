Partial Class FRM_ConcreteSections

End Class
