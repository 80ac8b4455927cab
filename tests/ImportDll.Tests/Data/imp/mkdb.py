#!/usr/bin/env python3
"""Writes the SQLite import samples beside this script (test data for ImportTests), with only the
tables and columns that ThImport's routines read: Alpha-Geo SurPro .sd (ThImport.48) and .pd (49),
e-Survey SurPad .pd (50), Kolida KSurvey .data (52). Each job holds point 201 measured from base
BASE1 and point 202 with no base (the import puts it on BASE1 too). gnss/gnss.pd is a GNSS-only job
with no base (see gnss())."""
import os
import sqlite3

HERE = os.path.dirname(os.path.abspath(__file__))
BASE = ("BASE1", 45.5, 11.25, 140.0)
# name, code, E, N, H (local), lat, lon, h (WGS84), antenna, PDOP, HRMS, VRMS, sats, base
PTS = [("201", "SPIGOLO", 5010.0, 5020.0, 99.0, 45.5001, 11.2502, 150.0, 1.8, 1.2, 0.01, 0.02, 12, BASE),
       ("202", "PALO", 4990.0, 4980.0, 97.0, 45.4999, 11.2498, 148.0, 2.0, 1.5, 0.015, 0.03, 10, None)]


def db(name, script, rows):
    path = os.path.join(HERE, name)
    if os.path.exists(path):
        os.remove(path)
    c = sqlite3.connect(path)
    c.execute("PRAGMA page_size=512")
    c.executescript(script)
    for sql, vals in rows:
        c.execute(sql, vals)
    c.commit()
    c.execute("VACUUM")
    c.close()


def base(p):
    b = p[13] or ("", 0, 0, 0)
    return b


def alphageo_sd():
    rows = []
    for i, p in enumerate(PTS, 1):
        b = base(p)
        rows.append(("INSERT INTO Entity VALUES (?,0,?,?,'')", (i, p[0], p[1])))
        rows.append(("INSERT INTO Point VALUES (?,?,?,?,?)", (i, p[2], p[3], p[4], 100 + i)))
        rows.append(("INSERT INTO GPSCoordinate VALUES (?,?,?,?,?,?,?,?,?,?,'2024-05-10 10:20:30',?,?,?,'Fixed')",
                     (100 + i, p[5], p[6], p[7], p[8], p[9], p[10], p[11], p[12], b[0], b[1], b[2], b[3])))
    db("alphageo.sd", """
        CREATE TABLE Entity (ID INTEGER, Type INTEGER, Name TEXT, Code TEXT, ImageList TEXT);
        CREATE TABLE Point (ID INTEGER, East REAL, North REAL, Height REAL, GPSID INTEGER);
        CREATE TABLE GPSCoordinate (ID INTEGER, WGS84Latitude REAL, WGS84Longitude REAL, WGS84Altitude REAL,
            Antenna_AntennaHeight REAL, PDOP REAL, HRMS REAL, VRMS REAL, Satellite_Solution INTEGER, Base_ID TEXT,
            LocalTime TEXT, Base_Latitude REAL, Base_Longitude REAL, Base_Altitude REAL, Position_State TEXT);""", rows)


def pd(name, covariance):
    """Alpha-Geo .pd: Point, GPSCoordinate, Covariance. e-Survey .pd: no Covariance (the import works the
    matrix out from the RMS values); its GPSCoordinate has the tilt sensor's Pitch, Roll, Rot (levelled)."""
    rows = []
    for i, p in enumerate(PTS, 1):
        b = base(p)
        rows.append(("INSERT INTO Point VALUES (?,?,?,?,?,?,?,?,?,?)",
                     (i, p[0], 100 + i, p[1], p[2], p[3], p[4], p[5], p[6], p[7])))
        rows.append(("INSERT INTO GPSCoordinate VALUES (?,?,?,?,?,?,?,?,?,?,'2024-05-10','10:20:30',?,?,?,'FIXED',?,?%s)"
                     % ("" if covariance else ",0,0,0"),
                     (100 + i, p[5], p[6], p[7], p[8], p[9], p[10], p[11], p[12], b[0], b[1], b[2], b[3], p[10], p[10])))
        if covariance:
            rows.append(("INSERT INTO Covariance VALUES (?,0.0001,0.00002,0.00003,0.0004,0.00005,0.0009)", (100 + i,)))
    db(name, """
        CREATE TABLE Point (ID INTEGER, NAME TEXT, GPSID INTEGER, CODE TEXT, East REAL, North REAL, Height REAL,
            Latitude REAL, Longitude REAL, Altitude REAL);
        CREATE TABLE GPSCoordinate (ID INTEGER, WGS84Latitude REAL, WGS84Longitude REAL, WGS84Altitude REAL,
            Antenna_AntennaHeight REAL, PDOP REAL, HRMS REAL, VRMS REAL, Satellite_Locked INTEGER, Base_ID TEXT,
            LocalDate TEXT, LocalTime TEXT, Base_Latitude REAL, Base_Longitude REAL, Base_Altitude REAL,
            Pos_State TEXT, NRMS REAL, ERMS REAL%s);""" % ("" if covariance else ", Pitch REAL, Roll REAL, Rot REAL") + ("""
        CREATE TABLE Covariance (ID INTEGER, Covxx REAL, Covxy REAL, Covxz REAL, Covyy REAL, Covyz REAL,
            Covzz REAL);""" if covariance else ""), rows)


def ksurvey():
    rows = []
    for i, p in enumerate(PTS, 1):
        b = base(p)
        # KSurvey stores the height of the antenna phase centre's mark: the import adds the antenna.
        rows.append(("INSERT INTO SurveyBaseTable VALUES (0,?,?,?,?,?,?,?,?,?,?,4,?,?,?,?)",
                     (p[0], i, p[1], p[2], p[3], p[4], p[5], p[6], p[7] - p[8], p[8], p[10], p[11], p[9], p[12])))
        rows.append(("INSERT INTO SurveyExtTable VALUES (?,?,?,?,?)", (i, b[1], b[2], b[3], b[0])))
    db("ksurvey.data", """
        CREATE TABLE SurveyBaseTable (IsDelete INTEGER, PointName TEXT, SurveyBaseId INTEGER, Code TEXT,
            East REAL, North REAL, High REAL, Latitude REAL, Longitude REAL, Altitude REAL, HeightOfAntenna REAL,
            SolutionType INTEGER, HRMS REAL, VRMS REAL, PDOP REAL, SatInSolution INTEGER);
        CREATE TABLE SurveyExtTable (SurveyBaseId INTEGER, BaseLatitude REAL, BaseLongitude REAL,
            BaseAltitude REAL, BaseStationId TEXT);""", rows)


def gnss():
    """The same two points measured with no base, and an empty Point table: e-Survey then takes each
    GPSCoordinate row, which carries the Point columns too, as a point. Also the (empty) tables the other
    imports read: Alpha-Geo .pd and KSurvey find nothing in it; Alpha-Geo .sd finds only the .gpt beside it."""
    rows = []
    for i, p in enumerate(PTS, 1):
        b = ("", 0, 0, 0)
        rows.append(("INSERT INTO GPSCoordinate VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,'2024-05-10','10:20:30',"
                     "?,?,?,'FIXED',?,?,0,0,0)", (100 + i, p[0], 100 + i, p[1], p[2], p[3], p[4], p[5], p[6], p[7], p[5],
                                                  p[6], p[7], p[8], p[9], p[10], p[11], p[12], b[0], b[1], b[2], b[3],
                                                  p[10], p[10])))
    db(os.path.join("gnss", "gnss.pd"), """
        CREATE TABLE Entity (ID INTEGER, Type INTEGER, Name TEXT, Code TEXT, ImageList TEXT);
        CREATE TABLE Point (ID INTEGER, NAME TEXT, GPSID INTEGER, CODE TEXT);
        CREATE TABLE GPSCoordinate (ID INTEGER, NAME TEXT, GPSID INTEGER, CODE TEXT, East REAL, North REAL,
            Height REAL, Latitude REAL, Longitude REAL, Altitude REAL, WGS84Latitude REAL, WGS84Longitude REAL,
            WGS84Altitude REAL, Antenna_AntennaHeight REAL, PDOP REAL, HRMS REAL, VRMS REAL, Satellite_Locked INTEGER,
            Base_ID TEXT, LocalDate TEXT, LocalTime TEXT, Base_Latitude REAL, Base_Longitude REAL, Base_Altitude REAL,
            Pos_State TEXT, NRMS REAL, ERMS REAL, Pitch REAL, Roll REAL, Rot REAL);
        CREATE TABLE SurveyBaseTable (IsDelete INTEGER, SurveyBaseId INTEGER);
        CREATE TABLE SurveyExtTable (SurveyBaseId INTEGER);""", rows)


alphageo_sd()
pd("alphageo.pd", True)
pd("esurvey.pd", False)
ksurvey()
gnss()
