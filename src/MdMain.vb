' Holds the program's shared model store as one module: worksheet-name and help-file constants,
' capacity limits, one Structure per kind of model record, and a fixed-size Public array of each,
' all readable and writable from anywhere in the assembly without qualification. The arrays are
' created when the module is initialized and live for the whole run, so every caller shares the
' same slots and no ownership is enforced. Element types are Structures, so reading an element
' into a local copies its scalar fields, while any array field inside it still points at the same
' array. Parallel lookup arrays and output-format widths close the module.
Option Strict Off
Option Explicit On

''' <summary>
''' Option Strict Off lets the Const lines without an As clause take the type of their literal:
''' String for the names below, Integer for the FORM_ values at the end.
''' </summary>
Module MdMain
    ''' <summary>
    ''' Bare file names with no folder part, so any code that opens them has to supply the directory
    ''' itself.
    ''' </summary>
    Public Const HTML_MANUAL = "z-cui_manual_main.html"
    Public Const HTML_TEST = "z-cui_test_main.html"
    Public Const HTML_EXAMPLE = "z-cui_example_main.html"
    ''' <summary>
    ''' Each HTTP_ path starts with a slash and HTTP_FOLDER has no trailing slash, so joining the
    ''' folder with one path gives exactly one slash between them.
    ''' </summary>
    Public Const HTTP_FOLDER = "http://intranet.example"
    Public Const HTTP_MANUAL = "/z-cui_manual/z-cui_manual_main.html"
    Public Const HTTP_TEST = "/z-cui_manual/z-cui_test_main.html"
    Public Const HTTP_EXAMPLE = "/z-cui_example/z-cui_example_main.html"
    ''' <summary>
    ''' Help documents named without a folder, like the HTML_ names above.
    ''' </summary>
    Public Const HELP_MANUAL = "z-cui_manual.pdf"
    Public Const HELP_EXAMPLE = "z-cui_example_exercise.pdf"

    ''' <summary>
    ''' Workbook file names for the bar section property tables; the module-level FileBarPropJis and
    ''' FileBarPropUser strings and the ModelMainData fields of the same names are separate places
    ''' that can hold a full path.
    ''' </summary>
    Public Const BAR_PROP_JIS = "部材合成_JIS.xlsx"
    Public Const BAR_PROP_USER = "部材合成_USER.xlsx"

    ''' <summary>
    ''' Literal worksheet names in full-width Japanese text; any sheet found by one of these must
    ''' carry exactly these characters, so a renamed tab and its constant have to change together.
    ''' </summary>
    Public Const SHEET_NAME_ANALYSIS = "解析セット"
    Public Const SHEET_NAME_FILE = "ファイル名"
    Public Const SHEET_NAME_MATERIAL = "マテリアル"
    Public Const SHEET_NAME_PSHELL = "板プロパティ"
    Public Const SHEET_NAME_PAXIS = "軸対称プロパティ"
    Public Const SHEET_NAME_PBAR = "梁プロパティ"
    Public Const SHEET_NAME_PSOLID = "ソリッドプロパティ"
    Public Const SHEET_NAME_PMASS = "質量プロパティ"

    ''' <summary>
    ''' Sheet names for geometry input, grouped like the record arrays Po and Gm below.
    ''' </summary>
    Public Const SHEET_NAME_POINT = "ポイント"
    Public Const SHEET_NAME_LINE = "ライン"
    Public Const SHEET_NAME_CURVE = "カーブ"
    Public Const SHEET_NAME_CIRCLE = "サークル"
    Public Const SHEET_NAME_SPLINE = "スプライン"
    Public Const SHEET_NAME_EDITCURVE = "カーブ編集"
    Public Const SHEET_NAME_SURFACE = "サーフェイス"
    Public Const SHEET_NAME_EDITSURFACE = "サーフェイス編集"
    Public Const SHEET_NAME_SOLID = "ソリッド"
    Public Const SHEET_NAME_EDITSOLID = "ソリッド編集"
    Public Const SHEET_NAME_SLICESOLID = "ソリッド分割"

    ''' <summary>
    ''' Sheet names for ID setting and meshing parameters, matching the Cum, Sua, Sum, Sup, Som and
    ''' Sop record arrays.
    ''' </summary>
    Public Const SHEET_NAME_IDSET = "ID設定"
    Public Const SHEET_NAME_CURVEMESH = "カーブメッシュ"
    Public Const SHEET_NAME_SURFACEMESHAPPROACH = "サーフェイスメッシュアプローチ"
    Public Const SHEET_NAME_SURFACEMESHSIZE = "サーフェイスメッシュサイズ"
    Public Const SHEET_NAME_SURFACEAUTOMESH = "サーフェイスオートメッシュ"
    Public Const SHEET_NAME_SOLIDMESHSIZE = "ソリッドメッシュサイズ"
    Public Const SHEET_NAME_SOLIDAUTOMESH = "ソリッドオートメッシュ"
    Public Const SHEET_NAME_SOLIDCLEANUP = "ソリッドクリーンアップ"

    ''' <summary>
    ''' Coordinate system, work plane and layer sheets, each as a pair of a definition sheet and a
    ''' settings sheet.
    ''' </summary>
    Public Const SHEET_NAME_COORDSYS = "座標系"
    Public Const SHEET_NAME_LOCALID = "座標系設定"
    Public Const SHEET_NAME_WORKSYS = "ワークプレーン"
    Public Const SHEET_NAME_WORKID = "ワークプレーン設定"
    Public Const SHEET_NAME_LAYERSYS = "レイヤ"
    Public Const SHEET_NAME_LAYERID = "レイヤ設定"

    ''' <summary>
    ''' Sheets for node masses, rigid elements and multipoint constraints (Ms, Rb and Mp below).
    ''' </summary>
    Public Const SHEET_NAME_NODEMASS = "節点質量"
    Public Const SHEET_NAME_RIGID = "剛体要素"
    Public Const SHEET_NAME_MPC = "多点拘束"

    ''' <summary>
    ''' Sheets for supports, boundary conditions and the three load cases (Lo, Eg, Dl below).
    ''' </summary>
    Public Const SHEET_NAME_SUPPORT = "サポート"
    Public Const SHEET_NAME_BOUNDARY = "拘束条件"
    Public Const SHEET_NAME_LOAD = "静解析"
    Public Const SHEET_NAME_MODE = "固有値解析"
    Public Const SHEET_NAME_DLOAD = "動解析"

    Public Const SHEET_NAME_VIEW = "ビュー"
    Public Const SHEET_NAME_OPTION = "オプション"


    ''' <summary>
    ''' Each MAX_ value is used as the upper bound in an array declaration, and VB bounds are
    ''' inclusive, so MAX_VIEW = 99 gives Vi 100 slots, indexed 0 through 99.
    ''' </summary>
    Public Const MAX_VIEW As Integer = 99
    Public Const MAX_INPUTID As Integer = 99
    ''' <summary>
    ''' Sets the bound of InIdx only; with 999999 that array holds 1,000,000 DataIndex elements.
    ''' </summary>
    Public Const MAX_INDEX As Integer = 999999
    Public Const MAX_TABLE As Integer = 99

    ''' <summary>
    ''' Bounds for the property tables Ma, Ba, Sh and So, 1000 slots each.
    ''' </summary>
    Public Const MAX_MATERIAL As Integer = 999
    Public Const MAX_BAR As Integer = 999
    Public Const MAX_SHELL As Integer = 999
    Public Const MAX_SOLID As Integer = 999

    ''' <summary>
    ''' MAX_GEOM sizes Gm and all six meshing arrays alike, so raising it grows seven arrays of
    ''' 100,000 elements each at once.
    ''' </summary>
    Public Const MAX_POINT As Integer = 99999
    Public Const MAX_GEOM As Integer = 99999

    ''' <summary>
    ''' MAX_RIGID bounds both Rb and El, so the two always have the same length.
    ''' </summary>
    Public Const MAX_MASS As Integer = 99999
    Public Const MAX_RIGID As Integer = 99999
    Public Const MAX_MPC As Integer = 99999

    ''' <summary>
    ''' MAX_BUNDARY, spelled as it stands, bounds both Vs and Bc; MAX_SUPPORT does not appear in any
    ''' declaration here.
    ''' </summary>
    Public Const MAX_SUPPORT As Integer = 999
    Public Const MAX_BUNDARY As Integer = 999
    Public Const MAX_LOAD As Integer = 999
    Public Const MAX_EIGEN As Integer = 999
    Public Const MAX_DLOAD As Integer = 999

    ''' <summary>
    ''' Only MAX_COORDSYS appears in the declarations below, for Cs, Ln, Ws, Wp, Ls and Ly, so
    ''' changing MAX_LOCALID, MAX_WORKSYS, MAX_WORKID, MAX_LAYERSYS or MAX_LAYERID alone resizes
    ''' nothing.
    ''' </summary>
    Public Const MAX_COORDSYS As Integer = 999
    Public Const MAX_LOCALID As Integer = 999
    Public Const MAX_WORKSYS As Integer = 999
    Public Const MAX_WORKID As Integer = 999
    Public Const MAX_LAYERSYS As Integer = 999
    Public Const MAX_LAYERID As Integer = 999

    ''' <summary>
    ''' MAX_BARDATA bounds both bar property tables; MAX_COPY bounds every Copy array, 1000 slots
    ''' each.
    ''' </summary>
    Public Const MAX_BARDATA As Integer = 999
    Public Const MAX_COPY As Integer = 999
    Public Const MAX_SURFACE_HOLE As Integer = 99

    ''' <summary>
    ''' One row of the JIS bar section table held in BarJisData: a section type string plus its
    ''' dimensions and section constants as Doubles; all fields default to zero or Nothing.
    ''' </summary>
    Public Structure BarDatabase
        Friend type As String
        Friend Height As Double
        Friend Width As Double
        Friend Thic1 As Double
        Friend Thic2 As Double
        Friend Area As Double
        Friend Ix As Double
        Friend Iy As Double
        Friend J As Double
        Friend Ax As Double
        Friend Ay As Double
        Friend Cx As Double
        Friend Cy As Double
    End Structure

    ''' <summary>
    ''' One Integer per record array or Copy array, with field names that follow those arrays
    ''' (CopyLn for CopyLn and so on); all start at zero, and nothing here ties any field to its
    ''' array's bound.
    ''' </summary>
    Public Structure numData
        Friend View As Integer
        Friend Table As Integer
        Friend Material As Integer
        Friend Bar As Integer
        Friend Shell As Integer
        Friend Solid As Integer
        Friend Csys As Integer
        Friend LocalId As Integer
        Friend WorkSys As Integer
        Friend WorkId As Integer
        Friend LayerSys As Integer
        Friend LayerId As Integer
        Friend Point As Integer
        Friend IdSetPoint As Integer
        Friend Geometry As Integer
        Friend CurveMesh As Integer
        Friend SurfMeshAppr As Integer
        Friend SurfMeshSize As Integer
        Friend SurfAutoMesh As Integer
        Friend SolidMeshSize As Integer
        Friend SolidAutoMesh As Integer
        Friend Mass As Integer
        Friend Rigid As Integer
        Friend Elas As Integer
        Friend Mpc As Integer
        Friend Support As Integer
        Friend Boundary As Integer
        Friend Load As Integer
        Friend Eigen As Integer
        Friend Dload As Integer
        Friend CopyLn As Integer
        Friend CopyWs As Integer
        Friend CopyWp As Integer
        Friend CopyLy As Integer
        Friend CopyPo As Integer
        Friend CopyLi As Integer
        Friend CopySu As Integer
        Friend CopyEsu As Integer
        Friend CopySo As Integer
        Friend CopyEso As Integer
        Friend CopySso As Integer
        Friend CopyId As Integer
        Friend CopyCum As Integer
        Friend CopySua As Integer
        Friend CopySum As Integer
        Friend CopySup As Integer
        Friend CopySom As Integer
        Friend CopySop As Integer
        Friend CopyMs As Integer
        Friend CopyRe As Integer
        Friend CopyMp As Integer
        Friend CopyBc As Integer
        Friend CopyLo As Integer
    End Structure

    ''' <summary>
    ''' A set of Booleans, one per input category, all False until set; the field names, including
    ''' SurfaceMeashApproach and Cupling, are used as spelled.
    ''' </summary>
    Public Structure ViewFlagCopy
        Friend Material As Boolean
        Friend PShell As Boolean
        Friend PBar As Boolean
        Friend PSolid As Boolean
        Friend Point As Boolean
        Friend Line As Boolean
        Friend Curve As Boolean
        Friend Circle As Boolean
        Friend Spline As Boolean
        Friend EditCurve As Boolean
        Friend Surface As Boolean
        Friend EditSurface As Boolean
        Friend Solid As Boolean
        Friend EditSolid As Boolean
        Friend SliceSolid As Boolean
        Friend IdSet As Boolean
        Friend CurveMeshSize As Boolean
        Friend SurfaceMeashApproach As Boolean
        Friend SurfaceMeshSize As Boolean
        Friend SurfaceAutoMesh As Boolean
        Friend SolidMeshSize As Boolean
        Friend SolidAutoMesh As Boolean
        Friend CoordSys As Boolean
        Friend LocalId As Boolean
        Friend WorkSys As Boolean
        Friend WorkId As Boolean
        Friend NodeMass As Boolean
        Friend Rigid As Boolean
        Friend Cupling As Boolean
        Friend Support As Boolean
        Friend Boundary As Boolean
        Friend Load As Boolean
        Friend Mode As Boolean
        Friend Dload As Boolean
    End Structure

    ''' <summary>
    ''' Its 28 Integer fields carry the same names as the module-level arrays (Vi, Cs, Ln, Cum ...
    ''' Dl), and an element is 112 bytes, so InIdx with 1,000,000 elements takes about 112 MB once
    ''' the module is initialized.
    ''' </summary>
    Public Structure DataIndex
        Friend Vi As Integer
        Friend Cs As Integer
        Friend Ln As Integer
        Friend Cum As Integer
        Friend Sua As Integer
        Friend Sum As Integer
        Friend Sup As Integer
        Friend Som As Integer
        Friend Sop As Integer
        Friend Ws As Integer
        Friend Wp As Integer
        Friend Ls As Integer
        Friend Ly As Integer
        Friend Ma As Integer
        Friend Ba As Integer
        Friend Sh As Integer
        Friend So As Integer
        Friend El As Integer
        Friend Po As Integer
        Friend Gm As Integer
        Friend Ms As Integer
        Friend Rb As Integer
        Friend Mp As Integer
        Friend Vs As Integer
        Friend Bc As Integer
        Friend Lo As Integer
        Friend Eg As Integer
        Friend Dl As Integer
    End Structure

    ''' <summary>
    ''' Run-wide settings: titles, solver and analysis selectors as Integers, IDs of the chosen set,
    ''' load and method, and file paths; there is a single instance, Main.
    ''' </summary>
    Public Structure ModelMainData
        Friend Version As String
        Friend Title As String
        Friend SubTitle As String
        Friend Solver As Integer
        Friend Dimension As Integer
        Friend AnaType As Integer
        Friend StepNo As Integer
        Friend Sid As Integer
        Friend Mid As Integer
        Friend Load As Integer
        Friend Meth As Integer
        Friend Dload As Integer
        Friend FilePath As String
        Friend FileExport As String
        Friend FileFemap As String
        Friend FileBarPropJis As String
        Friend FileBarPropUser As String
        Friend FileTable As String
        Friend FileCheck As String
    End Structure

    ''' <summary>
    ''' Here id is a String while most other record types use Integer; fidx is an Integer beside it.
    ''' </summary>
    Public Structure View
        Friend id As String
        Friend fidx As Integer
        Friend Title As String
        Friend iType As Integer
        Friend Type As String
        Friend RotaX As Double
        Friend RotaY As Double
        Friend RotaZ As Double
    End Structure

    ''' <summary>
    ''' Orthotropic material constants: three moduli, three shear moduli, three Poisson ratios and a
    ''' density, plus the fidx, id and title shared by the property records.
    ''' </summary>
    Public Structure ModelMaterial
        Friend fidx As Integer
        Friend id As Integer
        Friend Title As String
        Friend Ex As Double
        Friend Ey As Double
        Friend Eg As Double
        Friend Gx As Double
        Friend Gy As Double
        Friend Gz As Double
        Friend Nuxy As Double
        Friend Nuyz As Double
        Friend Nuxz As Double
        Friend den As Double
    End Structure

    ''' <summary>
    ''' Shell property record linked to a material through mid; flagMidNode is False and thic zero
    ''' until set.
    ''' </summary>
    Public Structure ModelShell
        Friend fidx As Integer
        Friend id As Integer
        Friend Title As String
        Friend mid As Integer
        Friend ShellType As Integer
        Friend ElemShape As Integer
        Friend mappedlevel As Integer
        Friend flagMidNode As Boolean
        Friend thic As Double
    End Structure

    ''' <summary>
    ''' Bar property record: Type is a free String, di1 to di6 hold section dimensions, and the
    ''' remaining Doubles hold section constants and stress-recovery coordinates; BarUserData reuses
    ''' this type, unlike BarJisData.
    ''' </summary>
    Public Structure ModelBar
        Friend fidx As Integer
        Friend id As Integer
        Friend Title As String
        Friend mid As Integer
        Friend Type As String
        Friend di1 As Double
        Friend di2 As Double
        Friend di3 As Double
        Friend di4 As Double
        Friend di5 As Double
        Friend di6 As Double
        Friend a As Double
        Friend i1 As Double
        Friend i2 As Double
        Friend j As Double
        Friend nsm As Double
        Friend c1 As Double
        Friend c2 As Double
        Friend d1 As Double
        Friend d2 As Double
        Friend e1 As Double
        Friend e2 As Double
        Friend f1 As Double
        Friend f2 As Double
        Friend k1 As Double
        Friend k2 As Double
        Friend i12 As Double
    End Structure

    ''' <summary>
    ''' Solid property record; same link to a material through mid as the shell and bar records.
    ''' </summary>
    Public Structure ModelSolid
        Friend fidx As Integer
        Friend id As Integer
        Friend Title As String
        Friend mid As Integer
        Friend ElemShape As Integer
        Friend mappedlevel As Integer
        Friend flagMidNode As Boolean
    End Structure

    ''' <summary>
    ''' Coordinate system with a type code, origin x, y, z and three rotations.
    ''' </summary>
    Public Structure ModelCsys
        Friend id As Integer
        Friend Title As String
        Friend type As Integer
        Friend x As Double
        Friend y As Double
        Friend z As Double
        Friend rotx As Double
        Friend roty As Double
        Friend rotz As Double
    End Structure

    ''' <summary>
    ''' p, x, y and z are array fields that start as Nothing; they must be ReDim'd before use, and a
    ''' copy of this structure shares the same arrays as the original.
    ''' </summary>
    Public Structure ModelLocalCsys
        Friend iType As Integer
        Friend id As Integer
        Friend axis As String
        Friend defCsys As Integer
        Friend outCsys As Integer
        Friend coord As Double
        Friend p() As Integer
        Friend x() As Double
        Friend y() As Double
        Friend z() As Double
    End Structure

    ''' <summary>
    ''' Work plane with point and vector arrays that start as Nothing, plus scalar gx, gy, gz; the
    ''' same sharing of arrays between copies applies.
    ''' </summary>
    Public Structure ModelWorkPlane
        Friend iType As Integer
        Friend id As Integer
        Friend axis As String
        Friend type As Integer
        Friend p() As Integer
        Friend x() As Double
        Friend y() As Double
        Friend z() As Double
        Friend gx As Double
        Friend gy As Double
        Friend gz As Double
        Friend VectX() As Double
        Friend VectY() As Double
        Friend VectZ() As Double
    End Structure

    ''' <summary>
    ''' Binds an ID to work plane wid; c() starts as Nothing.
    ''' </summary>
    Public Structure ModelWorkId
        Friend iType As Integer
        Friend id As Integer
        Friend wid As Integer
        Friend c() As Integer
    End Structure

    ''' <summary>
    ''' Layer record holding only a type, ID and title; the assignments to layers live in
    ''' ModelLayerId.
    ''' </summary>
    Public Structure ModelLayer
        Friend iType As Integer
        Friend id As Integer
        Friend Title As String
    End Structure

    ''' <summary>
    ''' Assigns a layer number; c() starts as Nothing like the other array fields.
    ''' </summary>
    Public Structure ModelLayerId
        Friend iType As Integer
        Friend id As Integer
        Friend Layer As Integer
        Friend c() As Integer
    End Structure

    ''' <summary>
    ''' A point with x, y, z coordinates and Integer cp and cd fields; records sit in Po, 100,000
    ''' slots.
    ''' </summary>
    Public Structure ModelPoint
        Friend fidx As Integer
        Friend id As Integer
        Friend x As Double
        Friend y As Double
        Friend z As Double
        Friend cp As Integer
        Friend cd As Integer
        Friend ps As Integer
    End Structure

    ''' <summary>
    ''' One record type serves every geometry entry in Gm, so most fields apply only to some values
    ''' of Type or iType. Count fields sit beside arrays of similar name (nfidxs/fidxs, nDv/Dvs,
    ''' nId/lid, nId2/lid2); the arrays start as Nothing and nothing here keeps a count equal to its
    ''' array's length.
    ''' </summary>
    Public Structure ModelLine
        Friend Type As String
        Friend iType As Integer
        Friend iSub As Integer
        Friend fidx As Integer
        Friend nfidxs As Integer
        Friend fidxs() As Integer
        Friend id As Integer
        Friend wid As Integer
        Friend pid As Integer
        Friend p1 As Integer
        Friend p2 As Integer
        Friend p3 As Integer
        Friend c1() As Double
        Friend c2() As Double
        Friend c3() As Double
        Friend c4() As Double
        Friend cp As Integer
        Friend cd As Integer
        Friend nId As Integer
        Friend nId2 As Integer
        Friend lid() As Integer
        Friend lid2() As Integer
        Friend t1 As Integer
        Friend t2 As Integer
        Friend Rad As Double
        Friend RadT As Double
        Friend Dia As Double
        Friend Ang As Double
        Friend Leng As Double
        Friend Leng2 As Double
        Friend Tol As Double
        Friend Thic As Double
        Friend Width As Double
        Friend Hei As Double
        Friend RadE As Double
        Friend DradL As Integer
        Friend Fact As Double
        Friend iTrim As Double
        Friend iRota As Integer
        Friend nDv As Integer
        Friend Dvs() As Integer
        Friend dv As Integer
        Friend x As Double
        Friend y As Double
        Friend z As Double
        Friend sPoi() As Integer
        Friend sPox() As Double
        Friend sPoy() As Double
        Friend sPoz() As Double
        Friend sVe1() As Double
        Friend sVe2() As Double
        Friend iRev As Integer
        Friend Title As String
        Friend iOperation As Integer
        Friend iDirMode As Integer
        Friend iDepthMode As Integer
        Friend iShape As Integer
    End Structure

    ''' <summary>
    ''' Curve mesh record; like the other mesh records it carries idf, idl and inc Integers beside
    ''' its own parameters.
    ''' </summary>
    Public Structure ModelCurveMesh
        Friend Type As String
        Friend iType As Integer
        Friend id As Integer
        Friend idf As Integer
        Friend idl As Integer
        Friend inc As Integer
        Friend numElem As Integer
        Friend meshSize As Double
        Friend minLine As Integer
        Friend minClosed As Integer
        Friend minOther As Integer
        Friend biasMethod As Integer
        Friend spacing As Integer
        Friend bias As Double
        Friend biasLoc As Integer
    End Structure

    ''' <summary>
    ''' Surface mesh approach record; p() starts as Nothing and must be sized before any element is
    ''' written.
    ''' </summary>
    Public Structure ModelSurfaceMeshApproch
        Friend Type As String
        Friend iType As Integer
        Friend id As Integer
        Friend idf As Integer
        Friend idl As Integer
        Friend inc As Integer
        Friend Approach As Integer
        Friend p() As Integer
    End Structure

    ''' <summary>
    ''' Surface mesh sizing parameters; Integer fields and Double fields are kept apart by type, so
    ''' a setting written as a fraction must go into a Double field.
    ''' </summary>
    Public Structure ModelSurfaceMeshSize
        Friend Type As String
        Friend iType As Integer
        Friend id As Integer
        Friend idf As Integer
        Friend idl As Integer
        Friend inc As Integer
        Friend MeshSize As Double
        Friend MinEdge As Integer
        Friend MaxAngle As Double
        Friend MaxOnSmall As Integer
        Friend SmallSize As Double
        Friend VertexAspect As Double
        Friend MappedRefinement As Integer
        Friend GrowthFactor As Double
        Friend RefineRatio As Double
    End Structure

    ''' <summary>
    ''' Surface automesh settings, from smoothing and midside options through mapped-mesh and
    ''' quad-layer controls; all scalars, so copying a record copies every setting.
    ''' </summary>
    Public Structure ModelSurfaceAutoMesh
        Friend Type As String
        Friend iType As Integer
        Friend id As Integer
        Friend idf As Integer
        Friend idl As Integer
        Friend inc As Integer
        Friend ElemShape As Integer
        Friend Mesher As Integer
        Friend MidsideGeom As Integer
        Friend MidsideAngle As Double
        Friend ConnectEdgeNodeTol As Double
        Friend SmoothLaplacian As Integer
        Friend SmoothIter As Integer
        Friend SmoothTolerance As Double
        Friend OffsetFrom As Integer
        Friend Offset As Double
        Friend MapPedLevel As Integer
        Friend MapAngleDeviation As Double
        Friend MapMinCornerAngle As Double
        Friend MapEqualOnly As Integer
        Friend MapSubdivisions As Integer
        Friend MapSplitQuads As Integer
        Friend MapAltTri As Integer
        Friend MapRightBias As Integer
        Friend PostMeshCleanup As Integer
        Friend QuadMeshLayers As Integer
        Friend QuadCutAngle As Double
        Friend MinBetween As Integer
        Friend MaxAspect As Double
        Friend QuickCutNodes As Integer
    End Structure

    ''' <summary>
    ''' Solid mesh sizing parameters, with field names in lower case unlike the surface version.
    ''' </summary>
    Public Structure ModelSolidMeshSize
        Friend Type As String
        Friend iType As Integer
        Friend id As Integer
        Friend idf As Integer
        Friend idl As Integer
        Friend inc As Integer
        Friend hexmesh As Integer
        Friend meshsize As Double
        Friend replaceall As Integer
        Friend minedge As Integer
        Friend maxangle As Double
        Friend maxonsmall As Integer
        Friend smallsize As Double
        Friend vertexaspect As Double
        Friend mappedrefinement As Integer
        Friend growthfactor As Double
        Friend refineratio As Double
        Friend refinesurf As Integer
        Friend matchadjacent As Integer
        Friend adjustcolor As Integer
    End Structure

    ''' <summary>
    ''' Solid automesh settings for element shape, midside nodes and surface element handling.
    ''' </summary>
    Public Structure ModelSolidAutoMesh
        Friend Type As String
        Friend iType As Integer
        Friend id As Integer
        Friend idf As Integer
        Friend idl As Integer
        Friend inc As Integer
        Friend elemshape As Integer
        Friend surfacemeshonly As Integer
        Friend makemidside As Integer
        Friend tetgrowth As Double
        Friend checksurfelem As Integer
        Friend deleteSurfElem As Integer
        Friend midsidegeom As Integer
        Friend midsideangle As Double
    End Structure

    ''' <summary>
    ''' Node mass record, either on point p or at x, y, z with cp and cd; lay is an Integer.
    ''' </summary>
    Public Structure ModelMass
        Friend id As Integer
        Friend lay As Integer
        Friend Mass As Double
        Friend Offx As Double
        Friend Offy As Double
        Friend Offz As Double
        Friend p As Integer
        Friend iType As Integer
        Friend x As Double
        Friend y As Double
        Friend z As Double
        Friend cp As Integer
        Friend cd As Integer
    End Structure

    ''' <summary>
    ''' Rigid element record with a main side given by MainId or MainX to MainZ and subordinate data
    ''' in Subp() and x(), y(), z(), all of which start as Nothing.
    ''' </summary>
    Public Structure ModelRigid
        Friend Type As Integer
        Friend MainType As Integer
        Friend SubType As Integer
        Friend id As Integer
        Friend lay As Integer
        Friend comp1 As Integer
        Friend Factor As Double
        Friend comp2 As Integer
        Friend MainX As Double
        Friend MainY As Double
        Friend MainZ As Double
        Friend MainId As Integer
        Friend x() As Double
        Friend y() As Double
        Friend z() As Double
        Friend cp As Integer
        Friend cd As Integer
        Friend Subp() As Integer
    End Structure

    ''' <summary>
    ''' Stored in El, which is bounded by MAX_RIGID rather than a limit of its own.
    ''' </summary>
    Public Structure ModelElass
        Friend id As Integer
        Friend Comp As Integer
        Friend Factor As Double
    End Structure

    ''' <summary>
    ''' Multipoint constraint record; p(), x(), y() and z() start as Nothing.
    ''' </summary>
    Public Structure ModelMpc
        Friend iType As Integer
        Friend id As Integer
        Friend lay As Integer
        Friend mid As Integer
        Friend sp As Integer
        Friend comp As Integer
        Friend p() As Integer
        Friend x() As Double
        Friend y() As Double
        Friend z() As Double
        Friend cp As Integer
        Friend cd As Integer
    End Structure

    ''' <summary>
    ''' Stored in Vs, whose bound is MAX_BUNDARY, shared with Bc.
    ''' </summary>
    Public Structure ModelSupport
        Friend id As Integer
        Friend comp As Integer
    End Structure

    ''' <summary>
    ''' Boundary condition record with set ID sid, component comp and either point IDs or
    ''' coordinates in arrays that start as Nothing.
    ''' </summary>
    Public Structure ModelBoundary
        Friend id As Integer
        Friend lay As Integer
        Friend sid As Integer
        Friend comp As Integer
        Friend iType As Integer
        Friend axis As String
        Friend coord As Double
        Friend p() As Integer
        Friend x() As Double
        Friend y() As Double
        Friend z() As Double
        Friend cp As Integer
        Friend cd As Integer
    End Structure

    ''' <summary>
    ''' Load record with scale sc, three components Loadx to Loadz, and target arrays that start as
    ''' Nothing.
    ''' </summary>
    Public Structure ModelLoad
        Friend id As Integer
        Friend lay As Integer
        Friend Type As String
        Friend iType As Integer
        Friend Title As String
        Friend Lid As Integer
        Friend sc As Double
        Friend Loadx As Double
        Friend Loady As Double
        Friend Loadz As Double
        Friend p() As Integer
        Friend x() As Double
        Friend y() As Double
        Friend z() As Double
        Friend cp As Integer
        Friend cd As Integer
    End Structure

    ''' <summary>
    ''' A record with an ID and FreqMax, stored in Eg and bounded by MAX_EIGEN.
    ''' </summary>
    Public Structure ModelMeth
        Friend id As Integer
        Friend FreqMax As Double
    End Structure

    ''' <summary>
    ''' Dynamic load record; Sheet and Cond are Strings, so they stay Nothing until assigned.
    ''' </summary>
    Public Structure ModelDload
        Friend id As Integer
        Friend sc1 As Double
        Friend sc2 As Double
        Friend tid As Integer
        Friend damp As Double
        Friend Sheet As String
        Friend Cond As String
    End Structure

    ''' <summary>
    ''' A table of nData x, y pairs; x() and y() start as Nothing and nothing ties nData to their
    ''' length.
    ''' </summary>
    Public Structure ModelTable
        Friend id As Integer
        Friend idx As Integer
        Friend nData As Integer
        Friend x() As Double
        Friend y() As Double
    End Structure

    ''' <summary>
    ''' Global options held once in Opt: a command name and parameters, four ErDou-style Double
    ''' tolerances, flagBarCalc, and paired iRound and iDec Integers for four quantities.
    ''' </summary>
    Public Structure ModelOption
        Friend CommandName As String
        Friend CommandPara As String
        Friend ErDou As Double
        Friend ErDoa As Double
        Friend ErRbe As Double
        Friend ErMpc As Double
        Friend flagBarCalc As Boolean
        Friend iRoundA As Integer
        Friend iRoundI As Integer
        Friend iRoundO As Integer
        Friend iRoundK As Integer
        Friend iDecA As Integer
        Friend iDecI As Integer
        Friend iDecO As Integer
        Friend iDecK As Integer
    End Structure

    ''' <summary>
    ''' Output request switches held once in Output; every flag is False and Destination zero until
    ''' set.
    ''' </summary>
    Public Structure ModelOutput
        Friend flag As Boolean
        Friend Destination As Integer
        Friend flagDisp As Boolean
        Friend flagOloa As Boolean
        Friend flagSpcf As Boolean
        Friend flagAcce As Boolean
        Friend flagMpc As Boolean
        Friend flagGpfo As Boolean
        Friend flagVelo As Boolean
        Friend flagCorner As Boolean
        Friend flagForc As Boolean
        Friend flagStre As Boolean
        Friend flagStra As Boolean
        Friend flagEse As Boolean
    End Structure

    ''' <summary>
    ''' Field width and decimal-count settings held in FmtL; IntW, DouW and ExpW read as widths and
    ''' DouD and ExpD as decimal counts, matching the FORM_ constants at the end of the module.
    ''' </summary>
    Public Structure FOramtLength
        Friend IntW As Integer
        Friend DouW As Integer
        Friend DouD As Integer
        Friend ExpW As Integer
        Friend ExpD As Integer
    End Structure

    ''' <summary>
    ''' The LoopData structures are the element types of the Copy arrays; each starts with idf and
    ''' idl and keeps its per-step values in arrays that must be ReDim'd before use, since they
    ''' start as Nothing.
    ''' </summary>
    Public Structure LoopDataLocalId
        Friend iType As Integer
        Friend idf As Integer
        Friend idl As Integer
        Friend n() As Integer
        Friend incL() As Integer
        Friend incP() As Integer
        Friend x() As Double
        Friend y() As Double
        Friend z() As Double
        Friend axis As String
        Friend c() As Double
    End Structure

    Public Structure LoopDataWorkSys
        Friend iType As Integer
        Friend idf As Integer
        Friend idl As Integer
        Friend n() As Integer
        Friend incW() As Integer
        Friend incP() As Integer
        Friend x() As Double
        Friend y() As Double
        Friend z() As Double
        Friend axis As String
        Friend c() As Double
    End Structure

    Public Structure LoopDataWorkID
        Friend iType As Integer
        Friend idf As Integer
        Friend idl As Integer
        Friend n() As Integer
        Friend inc() As Integer
        Friend incW() As Integer
        Friend incC() As Integer
    End Structure

    Public Structure LoopDataLayerID
        Friend iType As Integer
        Friend idf As Integer
        Friend idl As Integer
        Friend n() As Integer
        Friend inc() As Integer
        Friend incC() As Integer
    End Structure

    ''' <summary>
    ''' Unlike its siblings, incP here is a single Integer rather than an array.
    ''' </summary>
    Public Structure LoopDataPopint
        Friend idf As Integer
        Friend idl As Integer
        Friend n() As Integer
        Friend inc() As Integer
        Friend x() As Double
        Friend y() As Double
        Friend z() As Double
        Friend axis As String
        Friend incP As Integer
        Friend c() As Double
    End Structure

    Public Structure LoopDataLine
        Friend idf As Integer
        Friend idl As Integer
        Friend iType As Integer
        Friend n() As Integer
        Friend inc() As Integer
        Friend incP() As Integer
        Friend incC() As Integer
        Friend x() As Double
        Friend y() As Double
        Friend z() As Double
    End Structure

    ''' <summary>
    ''' Used by both CopySu and CopyEsu.
    ''' </summary>
    Public Structure LoopDataSurface
        Friend idf As Integer
        Friend idl As Integer
        Friend iType As Integer
        Friend n() As Integer
        Friend inc() As Integer
        Friend incP() As Integer
        Friend incL() As Integer
        Friend incS() As Integer
        Friend incS2() As Integer
        Friend x() As Double
        Friend y() As Double
        Friend z() As Double
    End Structure

    ''' <summary>
    ''' Shared by CopySo, CopyEso and CopySso; it has x() and y() array fields only.
    ''' </summary>
    Public Structure LoopDataSolid
        Friend idf As Integer
        Friend idl As Integer
        Friend iType As Integer
        Friend n() As Integer
        Friend inc() As Integer
        Friend incCu() As Integer
        Friend incSu() As Integer
        Friend incSo() As Integer
        Friend incSoSu() As Integer
        Friend x() As Double
        Friend y() As Double
    End Structure

    ''' <summary>
    ''' iFind is the only scalar beyond idf, idl and iType here.
    ''' </summary>
    Public Structure LoopDataIdSet
        Friend idf As Integer
        Friend idl As Integer
        Friend iType As Integer
        Friend n() As Integer
        Friend inc() As Integer
        Friend incPo() As Integer
        Friend incCu() As Integer
        Friend incSu() As Integer
        Friend incSo() As Integer
        Friend x() As Double
        Friend y() As Double
        Friend z() As Double
        Friend iFind As Integer
    End Structure

    Public Structure LoopDataCurveMesh
        Friend idf As Integer
        Friend idl As Integer
        Friend iType As Integer
        Friend n() As Integer
        Friend inc() As Integer
        Friend incL() As Integer
    End Structure

    Public Structure LoopDataSurfaceMeshApproach
        Friend idf As Integer
        Friend idl As Integer
        Friend iType As Integer
        Friend n() As Integer
        Friend inc() As Integer
        Friend incS() As Integer
        Friend incP() As Integer
    End Structure

    Public Structure LoopDataSurfaceMeshSize
        Friend idf As Integer
        Friend idl As Integer
        Friend iType As Integer
        Friend n() As Integer
        Friend inc() As Integer
        Friend incS() As Integer
    End Structure

    Public Structure LoopDataSolideAutoMesh
        Friend idf As Integer
        Friend idl As Integer
        Friend iType As Integer
        Friend n() As Integer
        Friend inc() As Integer
        Friend incS() As Integer
    End Structure

    Public Structure LoopDataSolidMeshSize
        Friend idf As Integer
        Friend idl As Integer
        Friend iType As Integer
        Friend n() As Integer
        Friend inc() As Integer
        Friend incS() As Integer
    End Structure

    Public Structure LoopDataSurfaceAutoMesh
        Friend idf As Integer
        Friend idl As Integer
        Friend iType As Integer
        Friend n() As Integer
        Friend inc() As Integer
        Friend incS() As Integer
    End Structure

    Public Structure LoopDataMass
        Friend iType As Integer
        Friend idf As Integer
        Friend idl As Integer
        Friend n() As Integer
        Friend incM() As Integer
        Friend incP() As Integer
        Friend x() As Double
        Friend y() As Double
        Friend z() As Double
    End Structure

    Public Structure LoopDataMpc
        Friend iType As Integer
        Friend idf As Integer
        Friend idl As Integer
        Friend n() As Integer
        Friend incM() As Integer
        Friend incS() As Integer
        Friend incP1() As Integer
        Friend incP2() As Integer
        Friend x() As Double
        Friend y() As Double
        Friend z() As Double
    End Structure

    ''' <summary>
    ''' Rigid loop data keyed by MainType and SubType rather than iType.
    ''' </summary>
    Public Structure LoopDataRigid
        Friend MainType As Integer
        Friend SubType As Integer
        Friend idf As Integer
        Friend idl As Integer
        Friend n() As Integer
        Friend incR() As Integer
        Friend incP() As Integer
        Friend incC() As Integer
        Friend x() As Double
        Friend y() As Double
        Friend z() As Double
    End Structure

    ''' <summary>
    ''' Element type of CopyBc; the name is spelled as it stands.
    ''' </summary>
    Public Structure LoopDataBoundaey
        Friend iType As Integer
        Friend idf As Integer
        Friend idl As Integer
        Friend n() As Integer
        Friend incB() As Integer
        Friend incP() As Integer
        Friend x() As Double
        Friend y() As Double
        Friend z() As Double
        Friend axis As String
        Friend c() As Double
    End Structure

    Public Structure LoopDataLoad
        Friend iType As Integer
        Friend idf As Integer
        Friend idl As Integer
        Friend n() As Integer
        Friend incL() As Integer
        Friend incP() As Integer
        Friend x() As Double
        Friend y() As Double
        Friend z() As Double
    End Structure

    ''' <summary>
    ''' Single shared instances; because they are Structures held in module fields, calls such as
    ''' num.Point += 1 act on the module's own copy.
    ''' </summary>
    Public num As numData
    Public vFlag As ViewFlagCopy
    Public Main As ModelMainData
    ''' <summary>
    ''' Allocated once at module initialization, about 112 MB for 1,000,000 elements of 28 Integers
    ''' each.
    ''' </summary>
    Public InIdx(MAX_INDEX) As DataIndex
    ''' <summary>
    ''' Reading an element into a local copies it: Dim v = Vi(3): v.Title = "A" leaves Vi(3).Title
    ''' unchanged, so writes must go through the array element itself.
    ''' </summary>
    Public Vi(MAX_VIEW) As View
    Public Ma(MAX_MATERIAL) As ModelMaterial
    Public Sh(MAX_SHELL) As ModelShell
    Public Ba(MAX_BAR) As ModelBar
    Public So(MAX_SOLID) As ModelSolid
    Public Cs(MAX_COORDSYS) As ModelCsys
    ''' <summary>
    ''' All five of these arrays use MAX_COORDSYS, giving 1000 slots each.
    ''' </summary>
    Public Ln(MAX_COORDSYS) As ModelLocalCsys
    Public Ws(MAX_COORDSYS) As ModelWorkPlane
    Public Wp(MAX_COORDSYS) As ModelWorkId
    Public Ls(MAX_COORDSYS) As ModelLayer
    Public Ly(MAX_COORDSYS) As ModelLayerId
    Public Po(MAX_POINT) As ModelPoint
    ''' <summary>
    ''' Gm and the six mesh arrays have 100,000 slots each, filled with default records (zeros,
    ''' False and Nothing) from the start.
    ''' </summary>
    Public Gm(MAX_GEOM) As ModelLine
    Public Cum(MAX_GEOM) As ModelCurveMesh
    Public Sua(MAX_GEOM) As ModelSurfaceMeshApproch
    Public Sum(MAX_GEOM) As ModelSurfaceMeshSize
    Public Sup(MAX_GEOM) As ModelSurfaceAutoMesh
    Public Som(MAX_GEOM) As ModelSolidMeshSize
    Public Sop(MAX_GEOM) As ModelSolidAutoMesh
    ''' <summary>
    ''' Ms, Rb, El and Mp each have 100,000 slots; Rb and El share the MAX_RIGID bound.
    ''' </summary>
    Public Ms(MAX_MASS) As ModelMass
    Public Rb(MAX_RIGID) As ModelRigid
    Public El(MAX_RIGID) As ModelElass
    Public Mp(MAX_MPC) As ModelMpc
    ''' <summary>
    ''' Vs and Bc both use MAX_BUNDARY, giving 1000 slots each.
    ''' </summary>
    Public Vs(MAX_BUNDARY) As ModelSupport
    Public Bc(MAX_BUNDARY) As ModelBoundary
    Public Lo(MAX_LOAD) As ModelLoad
    ''' <summary>
    ''' Eg holds ModelMeth records under MAX_EIGEN.
    ''' </summary>
    Public Eg(MAX_EIGEN) As ModelMeth
    Public Dl(MAX_DLOAD) As ModelDload
    ''' <summary>
    ''' Ta has MAX_TABLE + 1 = 100 slots.
    ''' </summary>
    Public Ta(MAX_TABLE) As ModelTable
    Public Opt As ModelOption
    Public Output As ModelOutput

    ''' <summary>
    ''' Width settings read by formatting code; the values start at zero, not at the FORM_
    ''' constants.
    ''' </summary>
    Public FmtL As FOramtLength
    ''' <summary>
    ''' Separate from Main.FileBarPropJis and Main.FileBarPropUser; setting one pair does not update
    ''' the other.
    ''' </summary>
    Public FileBarPropJis As String
    Public FileBarPropUser As String
    ''' <summary>
    ''' Row counts and loaded flags for the two bar tables; the flags are False at start both
    ''' explicitly and by default.
    ''' </summary>
    Public numBarJisData As Integer
    Public numBarUserData As Integer
    Public flagJisBarData As Boolean = False
    Public flagUserBarData As Boolean = False
    ''' <summary>
    ''' The JIS table uses BarDatabase rows while the user table uses ModelBar rows, so code moving
    ''' rows between them has to map fields by hand.
    ''' </summary>
    Public BarJisData(MAX_BARDATA) As BarDatabase
    Public BarUserData(MAX_BARDATA) As ModelBar
    ''' <summary>
    ''' Every Copy array has MAX_COPY + 1 = 1000 slots, and numData has a counter field named after
    ''' each one.
    ''' </summary>
    Public CopyLn(MAX_COPY) As LoopDataLocalId
    Public CopyWs(MAX_COPY) As LoopDataWorkSys
    Public CopyWp(MAX_COPY) As LoopDataWorkID
    Public CopyLy(MAX_COPY) As LoopDataLayerID
    Public CopyPo(MAX_COPY) As LoopDataPopint
    Public CopyLi(MAX_COPY) As LoopDataLine
    Public CopySu(MAX_COPY) As LoopDataSurface
    ''' <summary>
    ''' CopyEsu shares its element type with CopySu, and CopyEso and CopySso share theirs with
    ''' CopySo.
    ''' </summary>
    Public CopyEsu(MAX_COPY) As LoopDataSurface
    Public CopySo(MAX_COPY) As LoopDataSolid
    Public CopyEso(MAX_COPY) As LoopDataSolid
    Public CopySso(MAX_COPY) As LoopDataSolid
    Public CopyId(MAX_COPY) As LoopDataIdSet
    Public CopyCum(MAX_COPY) As LoopDataCurveMesh
    Public CopySua(MAX_COPY) As LoopDataSurfaceMeshApproach
    Public CopySum(MAX_COPY) As LoopDataSurfaceMeshSize
    Public CopySup(MAX_COPY) As LoopDataSurfaceAutoMesh
    Public CopySom(MAX_COPY) As LoopDataSolidMeshSize
    Public CopySop(MAX_COPY) As LoopDataSolideAutoMesh
    Public CopyMs(MAX_COPY) As LoopDataMass
    Public CopyRe(MAX_COPY) As LoopDataRigid
    Public CopyMp(MAX_COPY) As LoopDataMpc
    Public CopyBc(MAX_COPY) As LoopDataBoundaey
    Public CopyLo(MAX_COPY) As LoopDataLoad

    ''' <summary>
    ''' Parallel arrays of seven entries each: SolVerName(i) is paired with SolVerType(i), so
    ''' entries must be added, removed or reordered in both together.
    ''' </summary>
    Public SolVerName() As String = {"MSC/NASTRAN", "NX/NASTRAN", "NE/NASTRAN", "ANSYS", "ABAQUS", "LS-Dyna", "MSC/MARC"}
    Public SolVerType() As Integer = {4, 36, 31, 5, 16, 28, 29}

    ''' <summary>
    ''' Twenty-one section type keywords with "INPUT" at index 0; any code that stores a position in
    ''' this list depends on this order.
    ''' </summary>
    Public PbarType() As String = {"INPUT", "ROD", "TUBE", "L", "I", "CHAN", "T", "BOX", "BAR", "CROSS",
    "H", "T1", "I1", "CHAN1", "Z", "CHAN2", "T2", "BOX1", "HEXA", "HAT", "HAT1"}

    ''' <summary>
    ''' Five default values, the same count as the fields of FOramtLength: 5 and 12 for the integer
    ''' and double widths, 5 for the decimal counts.
    ''' </summary>
    Public Const FORM_INT = 5
    Public Const FORM_DOU = 12
    Public Const FORM_DDC = 5
    Public Const FORM_EXP = 12
    Public Const FORM_EDC = 5

End Module
