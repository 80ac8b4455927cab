"""Writes the sample device databases and instrument files used by ImportDll.Devices.Tests and by the
README's Start.exe examples: one small survey (GNSS base BASE1, rovers P1-P3, a total-station setup S1)
in each controller's own tables, as the forms read them. Run: python3 make_samples.py (from this folder)."""
import os, sqlite3, math, shutil

OUT = os.path.join(os.path.dirname(os.path.abspath(__file__)), "Devices", "Tablet1", "Interna")
TPS = os.path.join(os.path.dirname(os.path.abspath(__file__)), "TPS")
BASE = ("BASE1", 45.4642, 9.1900, 150.0)
ROVERS = [("P1", "muro", 45.4650, 9.1910, 151.2, 1010.5, 2030.25, 101.125),
          ("P2", "palo", 45.4655, 9.1915, 151.8, 1020.0, 2040.0, 101.5),
          ("P3", "casa", 45.4660, 9.1920, 152.1, 1030.0, 2050.0, 102.0)]
JPEG = bytes.fromhex("ffd8ffe000104a46494600010100000100010000ffd9")


def db(path, script, rows):
    os.makedirs(os.path.dirname(path), exist_ok=True)
    if os.path.exists(path):
        os.remove(path)
    c = sqlite3.connect(path)
    c.execute("PRAGMA page_size=1024")
    c.executescript(script)
    for sql, vals in rows:
        c.execute(sql, vals)
    c.commit()
    c.execute("VACUUM")
    c.close()


def pd(path, cad):
    """Cube-a / SurvX / SurPad project (.pd)."""
    s = """CREATE TABLE Antenna(HL1 REAL, HL2 REAL);
CREATE TABLE Point(ID INTEGER, GPSID INTEGER, NAME TEXT, CODE TEXT, CodeName TEXT, DeleteSign INTEGER, East REAL, North REAL,
 Height REAL, Latitude REAL, Longitude REAL, Altitude REAL);
CREATE TABLE GPSCoordinate(ID INTEGER, Antenna_AntennaHeight REAL, GDOP REAL, PDOP REAL, HRMS REAL, VRMS REAL, NRMS REAL, ERMS REAL,
 Satellite_Locked INTEGER, Base_ID TEXT, LocalDate TEXT, LocalTime TEXT, Base_Latitude REAL, Base_Longitude REAL, Base_Altitude REAL,
 Pos_State TEXT, WGS84Latitude REAL, WGS84Longitude REAL, WGS84Altitude REAL, CorrectX REAL, CorrectY REAL, CorrectH REAL);
CREATE TABLE Covariance(ID INTEGER, Covxx REAL, Covxy REAL, Covxz REAL, Covyy REAL, Covyz REAL, Covzz REAL);
CREATE TABLE CoordinateSystemDetail(Title TEXT, Value TEXT);
CREATE TABLE ImageRemark(PointID INTEGER, ImageRemark BLOB);
CREATE TABLE CADEntities(ID INTEGER, Deleted INTEGER, EntType INTEGER, EntMode INTEGER, Closed INTEGER, ParamS1 TEXT, LayerID INTEGER,
 ColorID INTEGER, LineTypeID INTEGER);
CREATE TABLE CADEntityVertices(ParentEntID INTEGER, PointID INTEGER, Easting REAL, Northing REAL, Elevation REAL, Ordering INTEGER);
CREATE TABLE CADLayers(ID INTEGER, Deleted INTEGER, Name TEXT, ColorID INTEGER, LnTypeID INTEGER);"""
    rows = [("INSERT INTO Antenna VALUES(0.1,0.1)", ())]
    rows += [("INSERT INTO CoordinateSystemDetail VALUES(?,?)", t) for t in
             [("Nome ellissoide", "WGS-84"), ("Modalità Proiezioni", "UTM")]]
    for i, (n, d, la, lo, h, e, no, q) in enumerate(ROVERS, 1):
        rows.append(("INSERT INTO Point VALUES(?,?,?,?,?,0,?,?,?,?,?,?)", (i, 100 + i, n, d, d, e, no, q, la, lo, h)))
        rows.append(("INSERT INTO GPSCoordinate VALUES(?,1.8,1.9,1.4,0.012,0.02,0.008,0.009,14,?,'2024-05-14','10:3%d:00',?,?,?,'FIXED',?,?,?,0,0,0)" % i,
                     (100 + i, BASE[0], BASE[1], BASE[2], BASE[3], la, lo, h)))
        rows.append(("INSERT INTO Covariance VALUES(?,0.0001,0.00001,0.00002,0.0001,0.00001,0.0004)", (100 + i,)))
        rows.append(("INSERT INTO ImageRemark VALUES(?,?)", (i, JPEG)))
    if cad:
        rows.append(("INSERT INTO CADLayers VALUES(7,0,'RECINZIONE',1,0)", ()))
        rows.append(("INSERT INTO CADEntities VALUES(1,0,2,0,0,'',7,256,0)", ()))
        rows += [("INSERT INTO CADEntityVertices VALUES(1,?,0,0,0,?)", (i, i - 1)) for i in (1, 2, 3)]
    db(path, s, rows)


def landstar(path, ts):
    """LandStar / Hi-Survey project (.db); latitudes and longitudes in radians."""
    s = """CREATE TABLE surveypointbody(id INTEGER, isdeleted INTEGER, pointName TEXT, description TEXT, code TEXT, localNehe REAL,
 localNehn REAL, localNehh REAL, wgsBlhb REAL, wgsBlhl REAL, wgsBlhh REAL, antHeightToAPR REAL, datetime TEXT, role INTEGER);
CREATE TABLE surveypointproperty(id INTEGER, dopsgDop REAL, dopspDop REAL, xPrecision REAL, yPrecision REAL, verPrecision REAL,
 satInfoInUseTotal INTEGER, matrixInfoVx REAL, matrixInfoXY REAL, matrixInfoXZ REAL, matrixInfoVY REAL, matrixInfoYZ REAL,
 matrixInfoVZ REAL, solutionStatus INTEGER);
CREATE TABLE Point_Media_Info(ID INTEGER, PicturePaths TEXT);
CREATE TABLE points_of_line(survey_point_id INTEGER, id TEXT);
CREATE TABLE linefeatures(cadLayerName TEXT, spointids TEXT);"""
    r = math.radians
    rows = []
    if ts:
        # Rows are read in stored order and each row after a base (role 2) is taken as a GNSS point of that base:
        # the total-station setup, with no WGS84 position, is stored before the GNSS session.
        rows.append(("INSERT INTO surveypointbody VALUES(10,0,'S1','stazione','ST',1000,2000,100,0,0,0,0,'2024-05-14 09:00:00',0)", ()))
        rows.append(("INSERT INTO surveypointbody VALUES(11,0,'T1','spigolo','SP',1010,2010,100,0,0,0,0,'2024-05-14 09:05:00',0)", ()))
    rows.append(("INSERT INTO surveypointbody VALUES(1,0,?,'base','BS',0,0,0,?,?,?,0,'2024-05-14 10:00:00',2)",
                 (BASE[0], r(BASE[1]), r(BASE[2]), BASE[3])))
    for i, (n, d, la, lo, h, e, no, q) in enumerate(ROVERS, 2):
        rows.append(("INSERT INTO surveypointbody VALUES(?,0,?,?,?,?,?,?,?,?,?,1.8,'2024-05-14 10:3%d:00',0)" % i,
                     (i, n, d, d.upper(), e, no, q, r(la), r(lo), h)))
        rows.append(("INSERT INTO surveypointproperty VALUES(?,1.9,1.4,0.008,0.009,0.02,14,0.0001,0.00001,0.00002,0.0001,0.00001,0.0004,2)", (i,)))
        rows.append(("INSERT INTO points_of_line VALUES(?,?)", (i, "L%d" % i)))
    rows.append(("INSERT INTO surveypointbody VALUES(9,1,'OLD','','',0,0,0,0,0,0,0,'',0)", ()))
    rows.append(("INSERT INTO Point_Media_Info VALUES(2,'P1_foto')", ()))
    rows.append(("INSERT INTO linefeatures VALUES('RECINZIONE','L2,L3,L4')", ()))
    if ts:
        s += """
CREATE TABLE TsStationHistoryTable(id INTEGER, station_point_id INTEGER, pt_name TEXT, InstrumentHeight REAL, BackSightPointId INTEGER,
 Orientation REAL);
CREATE TABLE TsBackSightPointTable(id INTEGER);
CREATE TABLE TsPointPropertyTable(id INTEGER, HistoryId INTEGER, Orientation REAL, verticalAngle REAL, TargetHeight REAL, SlopeDist REAL);"""
        rows.append(("INSERT INTO TsStationHistoryTable VALUES(1,10,'S1',1.55,0,0)", ()))
        rows.append(("INSERT INTO TsPointPropertyTable VALUES(11,1,0.785398163,1.570796327,1.8,14.142)", ()))
    db(path, s, rows)


def nuwa(path):
    s = """CREATE TABLE TbSurveyPoint(PointName TEXT, Code TEXT, E REAL, N REAL, H REAL, Lat84 REAL, Lon84 REAL, Height REAL, AntHeight REAL,
 HRMS REAL, VRMS REAL, PDOP REAL, USEDSAT INTEGER, Solution INTEGER, RefBaseName TEXT, RefBaseLat REAL, RefBaseLon REAL, RefBaseAlt REAL);"""
    rows = [("INSERT INTO TbSurveyPoint VALUES(?,?,?,?,?,?,?,?,1.8,0.012,0.02,1.4,14,5,?,?,?,?)", (n, d, e, no, q, la, lo, h) + BASE)
            for (n, d, la, lo, h, e, no, q) in ROVERS]
    db(path, s, rows)


def text(path, lines):
    os.makedirs(os.path.dirname(path), exist_ok=True)
    with open(path, "w", newline="\r\n") as f:
        f.write("\n".join(lines) + "\n")


def main():
    if os.path.isdir(OUT):
        shutil.rmtree(OUT)
    r = math.radians
    xpad = ["JOB,V1,DT2024-05-14,HM10:30:00,NMCantiere1.gfd,XX,NTRilievo di prova",
            "PNT,NM%s,ET0,NO0,EL0,XX,LT%.10f,LN%.10f,HT%.3f,TPGPS_BASE,NTbase" % (BASE[0], r(BASE[1]), r(BASE[2]), BASE[3])]
    for (n, d, la, lo, h, e, no, q) in ROVERS:
        xpad += ["GPS,XX,XX,BS%s,PT%s,LT%.10f,LN%.10f,HT%.3f,NT%s,CD%s,AH1.800,UE10:35:00" % (BASE[0], n, r(la), r(lo), h - 1.8, d, d.upper()),
                 "QTY,PD1.4,GD1.9,PH0.012,PV0.02,GP8,GS6,FQRTK_FIXED",
                 "COV,XX0.0001,XY0.00001,XZ0.00002,YY0.0001,YZ0.00001,ZZ0.0004",
                 "PNT,NM%s,ET%.3f,NO%.3f,EL%.3f,XX,XX,XX,XX,TPGPS_POINT,NT%s,CD%s" % (n, e, no, q, d, d.upper())]
    xpad += ["STB,TPNOORIENTATION,STS1",
             "TPS,XX,XX,XX,STS1,PTT1,HA0.785398163,VA1.570796327,SD14.142,TH1.800,IH1.550,NTspigolo,CDSP",
             "STE"]
    job = os.path.join(OUT, "X-PAD", "Cantiere1.site", "Rilievo1.raw")
    text(job, xpad)
    os.makedirs(os.path.join(OUT, "X-PAD", "Cantiere1.site", "Rilievo1_Img"))
    open(os.path.join(OUT, "X-PAD", "Cantiere1.site", "Rilievo1_Img", "P1.jpg"), "wb").write(JPEG)
    pd(os.path.join(OUT, "ObsatoCube", "Project", "Lotto1", "Data", "Lotto1.pd"), True)
    pd(os.path.join(OUT, "SurPad", "Project", "Strada1.pd"), False)
    nuwa(os.path.join(OUT, "TersusSurvey", "Projects", "Nuwa1.tw"))
    landstar(os.path.join(OUT, "CHCNAV", "Projects", "Piazza1", "Piazza1.db"), True)
    open(os.path.join(OUT, "CHCNAV", "Projects", "Piazza1", "option.db"), "wb").write(b"")
    os.makedirs(os.path.join(OUT, "CHCNAV", "Projects", "Piazza1", "Media", "Picture"))
    open(os.path.join(OUT, "CHCNAV", "Projects", "Piazza1", "Media", "Picture", "P1_foto.jpg"), "wb").write(JPEG)
    landstar(os.path.join(OUT, "ZHD", "Projet", "Road", "Viale1.db"), False)
    book = os.path.join(OUT, "Android", "data", "it.gecsoftware.tpad", "Books", "Libretto1")
    os.makedirs(os.path.join(book, "Attachments", "bl_points", "P1"))
    shutil.copy(os.path.join(OUT, "ObsatoCube", "Project", "Lotto1", "Data", "Lotto1.pd"), os.path.join(book, "_.tpddb"))
    open(os.path.join(book, "Attachments", "bl_points", "P1", "foto1.jpg"), "wb").write(JPEG)
    os.makedirs(os.path.join(OUT, "Android", "data", "com.aryuthere.visionplus", "files", "missions"))
    open(os.path.join(OUT, "Android", "data", "com.aryuthere.visionplus", "files", "missions", ".keep"), "w").close()
    # Obsato TPS memory (copied into a device folder named like a drive, e.g. "E:", by the tests and the README)
    text(os.path.join(TPS, "FILE", "JOB1.R15"), ["C,S1,1000.000,2000.000,100.000,1.550,Stazione",
                                                 "E,T1,162000,324000,1.800,spigolo,14.142",
                                                 "E,T2,243000,291600,1.800,palo,20.500",
                                                 "B,T1,2010.000,1010.000,100.000,,spigolo"])
    text(os.path.join(TPS, "FILE", "JOB2.R25"), ["A,S1,1000.000,2000.000,100.000,1.550,Stazione"] +
         ["F,%s,%d,324000,0,%.3f,0,1.800,%.3f,%.3f,100.000,0,0,0,0,0,0,0,0,%s" % (n, az, d, 2000 + d, 1000 + d, c)
          for n, az, d, c in [("T1", 162000, 14.142, "spigolo"), ("T2", 243000, 20.5, "palo")]])
    text(os.path.join(TPS, "Jobs", "JOB3.R20"), ["HEADER", "\tUNITS", "\t\tANGULAR GRADS", "\t\tLINEAR METRE", "\tEND", "\tPROJECT",
                                                 '\t\tNAME "Cantiere R20"', "\tEND", "END", "DATABASE", "\tPOINTS",
                                                 '\t\t1,"S1",1000.000,2000.000,100.000,"stazione"', "\tEND", "END", "THEODOLITE", "\tSETUP",
                                                 '\t\tSTN_ID "S1"', "\t\tINST_HT 1.550;", "\tEND", "\tSLOPE",
                                                 '\t\t1,"T1",0,50.0000,100.0000,14.142,1.800', "\tEND", "END"])
    open(os.path.join(os.path.dirname(TPS), "missione1.csv"), "w").write(
        "latitude,longitude,altitude(m)\n45.4650,9.1910,60\n45.4660,9.1920,60\n")


main()
