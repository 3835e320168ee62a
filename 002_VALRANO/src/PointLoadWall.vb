Class PointLoadWall
End Class
Class PointLoadSoil
End Class
Class MomentonWall
End Class
