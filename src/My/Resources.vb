
Namespace My.Resources

    ''' <summary>
    ''' The component icons. Each is a blank 24x24 placeholder: the plug-in ships no art.
    ''' </summary>
    Friend Module Resources
        ''' <summary>
        ''' Each property is auto-implemented and read-only, so its bitmap is made once and the same
        ''' instance is returned on every read; drawing on it or disposing it changes it for every
        ''' later reader.
        ''' </summary>
        Friend ReadOnly Property Default_24x24_CurveFrame As New System.Drawing.Bitmap(24, 24)
        ''' <summary>
        ''' All 33 properties share one module, so the first read of any one of them runs every
        ''' initializer and creates all 33 bitmaps at once, not just the one asked for.
        ''' </summary>
        Friend ReadOnly Property Default_24x24_CurveFrames As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_CurveFramesHorizontal As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_CurveFramesPerpendicular As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_CurveHorizontalFrame As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_CurvePerpendicularFrame As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_CylindricalPoint As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_Distance As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_DivideCurve As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_DivideCurveLength As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_DivideDistance As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_DivideSurface As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_GenericClosestPoint As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_HexagonalGrid As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_PointComponents As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_PointSetCP As New System.Drawing.Bitmap(24, 24)
        ''' <summary>
        ''' The Bitmap(width, height) constructor makes a 24 by 24 image in 32-bit ARGB format, so
        ''' each icon has an alpha channel.
        ''' </summary>
        Friend ReadOnly Property Default_24x24_RectangularGrid As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_SortPoints As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_SphericalDistribution As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_SquareGrid As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_SurfaceFrames As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_TriangularGrid As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_UnitVectorX As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_UnitVectorY As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_UnitVectorZ As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_VectorAddition As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_VectorAngle As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_VectorCrossProduct As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_VectorDisplay As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_VectorDotProduct As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_VectorMassAddition As New System.Drawing.Bitmap(24, 24)
        Friend ReadOnly Property Default_24x24_VectorRotate As New System.Drawing.Bitmap(24, 24)
        ''' <summary>
        ''' A component shows one of these only by returning it from its Internal_Icon_24x24
        ''' override, which Icon_24x24 hands on unchanged; nothing in the module releases the
        ''' bitmaps, so they last as long as the process.
        ''' </summary>
        Friend ReadOnly Property Default_24x24_VectorUnitize As New System.Drawing.Bitmap(24, 24)
    End Module

End Namespace
