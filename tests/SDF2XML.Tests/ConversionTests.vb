''' <summary>
''' Feeds SDF text through ConvertText, which writes it to a temporary file, converts it at class 2
''' and returns the XML text; the result is then read back with XML literals or searched as raw
''' text. One test covers every section of the bundled sample.sdf, and the others build small inputs
''' where each section opens with a BEGIN line, closes with its END line and has inner blocks ended
''' by END:. Several inputs start from TwoProfiles so that later data can refer to profiles by name;
''' the converter writes those profiles as P001 and P002 in header order.
''' </summary>
Public Class ConversionTests
    ''' <summary>
    ''' Declares the profiles "PF 1" and "PF 2", one per vbLf-separated line. Result blocks that
    ''' name them land at profile positions 0 and 1, and a block that names any other profile is
    ''' dropped.
    ''' </summary>
    Private Const TwoProfiles As String = "BEGIN HEADER:" & vbLf & "NUMBER OF PROFILES: 2" & vbLf & "PROFILE NAMES:" & vbLf & "PF 1" & vbLf & "PF 2" & vbLf & "END HEADER:" & vbLf

    <Fact>
    Sub ConvertsEverySectionOfTheSample()
        ' sample.sdf is opened by a relative path, so it must sit in the test run's current folder
        ' beside the test assembly.
        Dim ras = XDocument.Parse(ConvertText(File.ReadAllText("sample.sdf"))).<RAS2GIS>
        Dim header = ras.<Header>
        Assert.Equal("TIN", header.<DTM>.@Type)
        Assert.Equal("tin1", header.<DTM>.@Layer)
        Assert.Equal("C:\gis\river", header.<StreamLayer>.@Workspace)
        Assert.Equal("xs.shp", header.<CrossSectionLayer>.@Layer)
        Assert.Equal("400.5", header.<SpatialExtent>.@YMax)
        ' Profile IDs come from the position in the header, zero-padded to three digits, not from
        ' the profile names.
        Assert.Equal({"P001", "P002"}, header.<Profiles>.<Profile>.Select(Function(p) p.@ID))
        ' The alias is the name with its space turned into an underscore, as in "PF 1" to "PF_1".
        Assert.Equal({"PF_1", "PF_2"}, header.<Profiles>.<Profile>.Select(Function(p) p.@Alias))
        Assert.Equal({"PF 1", "PF 2"}, header.<Profiles>.<Profile>.Select(Function(p) p.@Description))
        Assert.Equal({"1", "1", "STATEPLANE", "3101", "NAD83", "FEET", "NAVD88"},
                     {header.<NumberOfReaches>.Value, header.<NumberOfCrossSections>.Value, header.<MapProjection>.Value, header.<ProjectionZone>.Value,
                      header.<Datum>.Value, header.<MapUnits>.Value, header.<VerticalDatum>.Value})

        Dim network = ras.<StreamNetwork>
        Assert.Equal({"300.0", "400.0", "5.0", "2"}, {network.<EndPoint>(1).@X, network.<EndPoint>(1).@Y, network.<EndPoint>(1).@Z, network.<EndPoint>(1).@ID})
        Assert.Equal({"Creek", "Upper", "1", "2"}, {network.<Reach>.<StreamID>.Value, network.<Reach>.<ReachID>.Value, network.<Reach>.<FromPoint>.Value, network.<Reach>.<ToPoint>.Value})
        Assert.Equal({"500.0", "0.0"}, network.<Reach>.<CenterLine>.<Part>.<Point>.Select(Function(p) p.@Station))

        Dim xs = ras.<CrossSections>.<CrossSection>
        Assert.Equal({"Creek", "Upper", "Y", "Bridge _2"}, {xs.<StreamID>.Value, xs.<ReachID>.Value, xs.<Interp>.Value, xs.<NodeName>.Value})
        Assert.Equal({"150.0", "160.0"}, xs.<CutLine>.<Part>.<Point>.Select(Function(p) p.@X))
        Assert.Equal({"0.25", "0.75"}, {xs.<BankPositions>.@Left, xs.<BankPositions>.@Right})
        Assert.Equal({"10.1", "20.2", "30.3"}, {xs.<ReachLengths>.@Left, xs.<ReachLengths>.@Center, xs.<ReachLengths>.@Right})
        Assert.Equal({"12.5", "14.5"}, xs.<WaterElevations>.<WaterElevation>.Select(Function(w) w.@Value))
        Assert.Equal({"150.5", "159.5"}, xs.<WaterSurfaceExtents>.<WaterSurfaceExtent>(1).<Point>.Select(Function(p) p.@X))
        Assert.Equal({"151.5", "158.5"}, xs.<ActiveWSExtents>.<ActiveWSExtent>(1).<Point>.Select(Function(p) p.@X))
        Assert.Equal("4.5", xs.<Velocities>.<VelocityValues>(1).<Velocity>.@Value)
        Assert.Equal("0.1", xs.<IceThicknessData>.<IceThicknessValues>(0).<IceThickness>.@Value)
        Assert.Equal("1.1", xs.<ShearStressData>.<ShearStressValues>(0).<ShearStress>.@Value)
        Assert.Equal("3.3", xs.<StreamPowerData>.<StreamPowerValues>(0).<StreamPower>.@Value)
        ' A profile with no stream power data still gets a StreamPowerValues element, which has no
        ' children.
        Assert.Empty(xs.<StreamPowerData>.<StreamPowerValues>(1).Elements())
        Assert.Equal({"20.0", "21.0"}, xs.<SurfaceLine>.<Part>.<Point>.Select(Function(p) p.@Z))
        Assert.Equal({"0.06", "0.035"}, xs.<NValues>.<NValue>.Select(Function(n) n.@NValue))
        Assert.Equal({"1", "0.1", "15.0"}, {xs.<Levee>.@LeveeID, xs.<Levee>.@AlongF, xs.<Levee>.@Elevation})
        Assert.Equal({"0.0", "0.2"}, {xs.<IneffectiveArea>.@BegFrac, xs.<IneffectiveArea>.@EndFrac})

        Dim bound = ras.<BoundingPolygons>.<BoundingPolygon>
        Assert.Equal("P001", bound.@ProfileID)
        Assert.Equal({"240.0", "270.0", "270.0"}, bound.<Polygons>.<Polygon>.<Part>.<Point>.Select(Function(p) p.@Y))

        Dim area = ras.<StorageAreas>.<StorageArea>
        Assert.Equal("Pond 1", area.<StorageAreaID>.Value)
        Assert.Equal("P002", area.<WaterElevations>.<WaterElevation>(1).@ProfileID)
        Assert.Equal({"500.0", "510.0"}, area.<Polygon>.<Part>.<Point>.Select(Function(p) p.@Y))
        Assert.Equal({"0.0", "100.0"}, area.<ElevationVolume>.<Point>.Select(Function(p) p.@Volume))
        Assert.Equal("9.0", area.<Terrain>.<Point>.@Z)
    End Sub

    <Fact>
    Sub HeaderSplitsLayerPathsAndNamesProfiles()
        Dim xml = ConvertText(
            "BEGIN HEADER:" & vbLf &
            "DTM: C:\g&is\dem/tin1" & vbLf &
            "STREAM LAYER: /data/&net/streams" & vbLf &
            "CROSS-SECTION LAYER: xs" & vbLf &
            "BEGIN SPATIAL EXTENT:" & vbLf & "XMIN: 1" & vbLf & "YMAX: 4" & vbLf & "END SPATIAL EXTENT:" & vbLf &
            "NUMBER OF PROFILES: 4" & vbLf & "PROFILE NAMES:" & vbLf &
            "PF 1 & Max" & vbLf & "_A very long profile name_" & vbLf & "123456789012345 x" & vbLf & "<100 yr>" & vbLf &
            "END HEADER:")
        ' The DTM path is split at its last backslash even though a forward slash follows it, so
        ' "dem/tin1" stays whole as the layer. The "&" is dropped from the workspace, leaving
        ' "C:\gis".
        Assert.Contains("Layer=""dem/tin1"" Workspace=""C:\gis""/>", xml)
        ' With no backslash present, the split falls at the last forward slash, and the "&" is
        ' again removed from the workspace.
        Assert.Contains("<StreamLayer Layer=""streams"" Workspace=""/data/net""/>", xml)
        ' A layer value with no separator at all produces empty Layer and Workspace attributes,
        ' not a layer of "xs".
        Assert.Contains("<CrossSectionLayer Layer="""" Workspace=""""/>", xml)
        ' Only the extent lines that are present become attributes, so XMIN and YMAX give exactly
        ' these two.
        Assert.Contains("<SpatialExtent XMin=""1"" YMax=""4""/>", xml)
        ' In the alias, each space and the "&" become underscores, so "PF 1 & Max" turns into
        ' PF_1___Max. The description keeps the original text, which the XML then escapes.
        Assert.Contains("<Profile ID=""P001"" Alias=""PF_1___Max"" Description=""PF 1 &amp; Max""/>", xml)
        ' The leading underscore is removed before the alias is cut to 15 characters.
        ' A_very_long_pro is exactly 15.
        Assert.Contains("<Profile ID=""P002"" Alias=""A_very_long_pro""", xml)
        ' A name of 17 characters is cut to its first 15, which here also drops the space.
        Assert.Contains("<Profile ID=""P003"" Alias=""123456789012345""", xml)
        ' Angle brackets survive in both alias and description; only the space becomes an
        ' underscore.
        Assert.Contains("<Profile ID=""P004"" Alias=""&lt;100_yr&gt;"" Description=""&lt;100 yr&gt;""/>", xml)
    End Sub

    <Fact>
    Sub EachReachKeepsItsOwnCenterLine()
        ' The second reach has no STREAM ID and only one centerline point. This shows that neither
        ' value carries over from the first reach.
        Dim reaches = XDocument.Parse(ConvertText(
            "BEGIN STREAM NETWORK:" & vbLf &
            "REACH:" & vbLf & "STREAM ID: Big & Little" & vbLf & "REACH ID: A1" & vbLf & "CENTERLINE:" & vbLf & "1, 2, 3, 100" & vbLf & "4, 5, 6, 0" & vbLf & "END:" & vbLf &
            "REACH:" & vbLf & "REACH ID: B1" & vbLf & "CENTERLINE:" & vbLf & "7, 8, 9, 50" & vbLf & "END:" & vbLf &
            "END STREAM NETWORK:")).<RAS2GIS>.<StreamNetwork>.<Reach>
        Assert.Equal({"A1", "B1"}, reaches.<ReachID>.Select(Function(r) r.Value))
        Assert.Equal("Big & Little", reaches(0).<StreamID>.Value)
        ' Each centerline line is read as X, Y, Z, station, so X comes from the first value.
        Assert.Equal({"1", "4"}, reaches(0).<CenterLine>.<Part>.<Point>.Select(Function(p) p.@X))
        Assert.Equal({"50"}, reaches(1).<CenterLine>.<Part>.<Point>.Select(Function(p) p.@Station))
    End Sub

    <Fact>
    Sub CrossSectionDefaultsAndResultsByProfile()
        ' The first section states profile results out of order and includes an unknown profile.
        ' The second section has reach lengths but no results at all.
        Dim sections = XDocument.Parse(ConvertText(TwoProfiles &
            "BEGIN CROSS-SECTIONS:" & vbLf &
            "CROSS-SECTION:" & vbLf & "REACH ID: Upper & Lower" & vbLf & "STATION: 10 *" & vbLf & "WATER ELEVATION: 1, 2" & vbLf &
            "PROFILE ID: PF 2" & vbLf & "VELOCITIES:" & vbLf & "0.5, 9" & vbLf &
            "PROFILE ID: Other" & vbLf & "VELOCITIES:" & vbLf & "0.5, 8" & vbLf &
            "PROFILE ID: PF 1" & vbLf & "VELOCITIES:" & vbLf & "0.1, 1" & vbLf & "0.9, 2" & vbLf &
            "END:" & vbLf &
            "CROSS-SECTION:" & vbLf & "STATION: 20" & vbLf & "REACH LENGTHS: 5, 6, 7" & vbLf & "WATER ELEVATION: 3, 4" & vbLf & "END:" & vbLf &
            "END CROSS-SECTIONS:")).<RAS2GIS>.<CrossSections>.<CrossSection>
        Assert.Equal("Upper & Lower", sections(0).<ReachID>.Value)
        ' The trailing "*" on STATION sets Interp to "Y". Station values are trimmed before
        ' comparison because spacing around them can remain.
        Assert.Equal("Y", sections(0).<Interp>.Value)
        Assert.Equal("10", sections(0).<Station>.Value.Trim())
        ' With no REACH LENGTHS line, no ReachLengths element is written.
        Assert.Empty(sections(0).<ReachLengths>)
        ' Bank positions that are absent default to 0.
        Assert.Equal({"0", "0"}, {sections(0).<BankPositions>.@Left, sections(0).<BankPositions>.@Right})
        Dim velocities = sections(0).<Velocities>.<VelocityValues>
        Assert.Equal({"1", "2"}, velocities(0).<Velocity>.Select(Function(v) v.@Value))
        ' The block for "Other" is skipped, so the PF 2 entry holds only 9.
        Assert.Equal({"9"}, velocities(1).<Velocity>.Select(Function(v) v.@Value))
        Assert.Equal("N", sections(1).<Interp>.Value)
        Assert.Equal("6", sections(1).<ReachLengths>.@Center)
        ' Without any results, no Velocities element is written, and a plain station gives Interp
        ' "N".
        Assert.Empty(sections(1).<Velocities>)
    End Sub

    <Fact>
    Sub BoundsWriteNumberedPolygonsOfKnownProfilesOnly()
        ' A coordinate line before the first POLYGON marker is ignored. Each POLYGON marker starts
        ' a new polygon, and limits for an unknown profile produce nothing.
        Dim bounds = XDocument.Parse(ConvertText(TwoProfiles &
            "BEGIN BOUNDS:" & vbLf &
            "PROFILE LIMITS:" & vbLf & "PROFILE ID: PF 2" & vbLf & "9, 9" & vbLf &
            "POLYGON:" & vbLf & "1, 1" & vbLf & "2, 2" & vbLf & "POLYGON:" & vbLf & "3, 3" & vbLf & "END:" & vbLf &
            "PROFILE LIMITS:" & vbLf & "PROFILE ID: Other" & vbLf & "POLYGON:" & vbLf & "5, 5" & vbLf & "END:" & vbLf &
            "END BOUNDS:")).<RAS2GIS>.<BoundingPolygons>.<BoundingPolygon>
        Assert.Equal({"P002"}, bounds.Select(Function(b) b.@ProfileID))
        Dim polygons = bounds.<Polygons>.<Polygon>
        Assert.Equal({"1", "2"}, polygons(0).<Part>.<Point>.Select(Function(p) p.@X))
        Assert.Equal({"3"}, polygons(1).<Part>.<Point>.Select(Function(p) p.@X))
    End Sub

    <Fact>
    Sub EachStorageAreaKeepsItsOwnPoints()
        ' Both areas are written with no space after the comma in WATER ELEVATION, and only the
        ' first area has volume and terrain data.
        Dim areas = XDocument.Parse(ConvertText(TwoProfiles &
            "BEGIN STORAGE AREAS:" & vbLf &
            "SA ID: Pond #1" & vbLf & "WATER ELEVATION: 5,6" & vbLf & "POLYGON:" & vbLf & "1, 2" & vbLf &
            "ELEVATION VOLUME:" & vbLf & "5, 10" & vbLf & "TERRAIN:" & vbLf & "1, 2, 3" & vbLf & "END:" & vbLf &
            "SA ID: Lake" & vbLf & "WATER ELEVATION: 7,8" & vbLf & "POLYGON:" & vbLf & "3, 4" & vbLf & "END:" & vbLf &
            "END STORAGE AREAS:")).<RAS2GIS>.<StorageAreas>.<StorageArea>
        Assert.Equal({"Pond _1", "Lake"}, areas.<StorageAreaID>.Select(Function(a) a.Value))
        Assert.Equal({"7", "8"}, areas(1).<WaterElevations>.<WaterElevation>.Select(Function(w) w.@Value))
        Assert.Equal({"3"}, areas(1).<Polygon>.<Part>.<Point>.Select(Function(p) p.@X))
        ' The second area gets no ElevationVolume or Terrain elements, so the first area's points
        ' are not carried over.
        Assert.Empty(areas(1).<ElevationVolume>)
        Assert.Empty(areas(1).<Terrain>)
    End Sub

    <Fact>
    Sub SkipsLinesOutsideSectionsAndReplacesOutputAtClass2()
        ' Text before any section, blank lines and an ENDPOINT after the section has closed are
        ' all ignored. The pre-existing output file must be replaced, not appended to.
        Dim xml = ConvertText("junk" & vbLf & vbLf &
            "BEGIN STREAM NETWORK:" & vbLf & vbLf & "ENDPOINT: 1, 2, 3, 4" & vbLf & vbLf & "END STREAM NETWORK:" & vbLf &
            "ENDPOINT: 9, 9, 9, 9" & vbLf, "old output")
        Assert.DoesNotContain("old output", xml)
        ' The fourth value on an ENDPOINT line becomes its ID.
        Assert.Equal({"4"}, XDocument.Parse(xml).<RAS2GIS>.<StreamNetwork>.<EndPoint>.Select(Function(p) p.@ID))
    End Sub

    <Fact>
    Sub StopsWhenASectionLacksItsEndMarker()
        ' The conversion runs on a task with a time limit, so a loop waiting for the missing end
        ' marker fails the test instead of hanging it.
        Dim conversion = Task.Run(Function() ConvertText("BEGIN STREAM NETWORK:" & vbLf & "ENDPOINT: 1, 2, 3, 4" & vbLf))
        Assert.True(conversion.Wait(30000))
        ' The conversion stops with a partial file that lacks the closing root tag.
        Assert.DoesNotContain("</RAS2GIS>", conversion.Result)
    End Sub
End Class
