-- Schema and seed of the program's database, run when the database file does not exist yet.
-- Targets are kept in the meter's units (glucose in mg/dL).
CREATE TABLE UserProfile (UserNo INTEGER PRIMARY KEY, UserID TEXT NOT NULL, UserName TEXT, Birthday TEXT, Gender TEXT, Height REAL, Weight REAL,
  TargetBG_L REAL, TargetBG_U REAL, TargetBG_AC_L REAL, TargetBG_AC_U REAL, TargetBG_PC_L REAL, TargetBG_PC_U REAL,
  TargetKetone_L REAL, TargetKetone_U REAL, TargetKetone_AC_L REAL, TargetKetone_AC_U REAL, TargetKetone_PC_L REAL, TargetKetone_PC_U REAL,
  TargetCHOL_L REAL, TargetCHOL_U REAL, TargetCHOL_AC_L REAL, TargetCHOL_AC_U REAL, TargetCHOL_PC_L REAL, TargetCHOL_PC_U REAL,
  TargetUA_L REAL, TargetUA_U REAL, TargetUA_AC_L REAL, TargetUA_AC_U REAL, TargetUA_PC_L REAL, TargetUA_PC_U REAL,
  TargetLAC_L REAL, TargetLAC_U REAL, TargetLAC_AC_L REAL, TargetLAC_AC_U REAL, TargetLAC_PC_L REAL, TargetLAC_PC_U REAL,
  TargetHb_L REAL, TargetHb_U REAL, TargetHb_AC_L REAL, TargetHb_AC_U REAL, TargetHb_PC_L REAL, TargetHb_PC_U REAL,
  TargetHCT_L REAL, TargetHCT_U REAL, TargetHCT_AC_L REAL, TargetHCT_AC_U REAL, TargetHCT_PC_L REAL, TargetHCT_PC_U REAL,
  TargetSYS_L REAL, TargetSYS_U REAL,
  TargetDIA_L REAL, TargetDIA_U REAL,
  TargetPulse_L REAL, TargetPulse_U REAL,
  TargetTemp_L REAL, TargetTemp_U REAL);
-- MPShow bit k enables blood measure k (Glucose, Ketone, CHOL, UA, Lactate, Hb, HCT; bit 7 is HCT too),
-- BPShow bits enable SYS, DIA, Pulse, IRTShow bit 0 body temperature.
CREATE TABLE SoftwareSetting (MPShow INTEGER NOT NULL, BPShow INTEGER NOT NULL, IRTShow INTEGER NOT NULL);
CREATE TABLE Meter (MeterID TEXT PRIMARY KEY, SpecGlucoseLow INTEGER, SpecGlucoseHigh INTEGER, SpecKetoneLow INTEGER, SpecKetoneHigh INTEGER, SpecCHOLLow INTEGER, SpecCHOLHigh INTEGER, SpecUALow INTEGER, SpecUAHigh INTEGER, SpecLACLow INTEGER, SpecLACHigh INTEGER, SpecHbLow INTEGER, SpecHbHigh INTEGER, SpecHCTLow INTEGER, SpecHCTHigh INTEGER);
INSERT INTO UserProfile (UserNo, UserID, UserName, Birthday, Gender, Height, Weight, TargetBG_L, TargetBG_U, TargetBG_AC_L, TargetBG_AC_U, TargetBG_PC_L, TargetBG_PC_U, TargetKetone_L, TargetKetone_U, TargetKetone_AC_L, TargetKetone_AC_U, TargetKetone_PC_L, TargetKetone_PC_U, TargetCHOL_L, TargetCHOL_U, TargetCHOL_AC_L, TargetCHOL_AC_U, TargetCHOL_PC_L, TargetCHOL_PC_U, TargetUA_L, TargetUA_U, TargetUA_AC_L, TargetUA_AC_U, TargetUA_PC_L, TargetUA_PC_U, TargetLAC_L, TargetLAC_U, TargetLAC_AC_L, TargetLAC_AC_U, TargetLAC_PC_L, TargetLAC_PC_U, TargetHb_L, TargetHb_U, TargetHb_AC_L, TargetHb_AC_U, TargetHb_PC_L, TargetHb_PC_U, TargetHCT_L, TargetHCT_U, TargetHCT_AC_L, TargetHCT_AC_U, TargetHCT_PC_L, TargetHCT_PC_U, TargetSYS_L, TargetSYS_U, TargetDIA_L, TargetDIA_U, TargetPulse_L, TargetPulse_U, TargetTemp_L, TargetTemp_U)
  VALUES (1, 'User01', 'User 1', '1980/01/01', '0', 170, 65, 70, 130, 70, 130, 70, 130, 0, 0.6, 0, 0.6, 0, 0.6, 100, 200, 100, 200, 100, 200, 2, 7, 2, 7, 2, 7, 0.5, 2.2, 0.5, 2.2, 0.5, 2.2, 12, 16, 12, 16, 12, 16, 30, 50, 30, 50, 30, 50, 90, 140, 60, 90, 60, 100, 35.5, 37.5);
INSERT INTO SoftwareSetting (MPShow, BPShow, IRTShow) VALUES (9, 7, 1);
INSERT INTO Meter (MeterID, SpecGlucoseLow, SpecGlucoseHigh) VALUES ('TD4243', 20, 600);
INSERT INTO Meter (MeterID, SpecGlucoseLow, SpecGlucoseHigh) VALUES ('TD4231', 20, 600);
INSERT INTO Meter (MeterID, SpecGlucoseLow, SpecGlucoseHigh) VALUES ('TD4223', 20, 600);
INSERT INTO Meter (MeterID, SpecGlucoseLow, SpecGlucoseHigh) VALUES ('TD4225', 20, 600);
INSERT INTO Meter (MeterID, SpecGlucoseLow, SpecGlucoseHigh) VALUES ('TD4227', 20, 600);
INSERT INTO Meter (MeterID, SpecGlucoseLow, SpecGlucoseHigh) VALUES ('TD4222', 20, 600);
INSERT INTO Meter (MeterID, SpecGlucoseLow, SpecGlucoseHigh) VALUES ('TD4209', 20, 600);
INSERT INTO Meter (MeterID, SpecGlucoseLow, SpecGlucoseHigh) VALUES ('TD4207', 20, 600);
INSERT INTO Meter (MeterID, SpecGlucoseLow, SpecGlucoseHigh) VALUES ('TD4238', 20, 600);
INSERT INTO Meter (MeterID, SpecGlucoseLow, SpecGlucoseHigh) VALUES ('TD4253', 20, 600);
INSERT INTO Meter (MeterID, SpecGlucoseLow, SpecGlucoseHigh) VALUES ('TD4255', 20, 600);
INSERT INTO Meter (MeterID, SpecGlucoseLow, SpecGlucoseHigh) VALUES ('TD4261', 20, 600);
INSERT INTO Meter (MeterID) VALUES ('TD3213');
INSERT INTO Meter (MeterID) VALUES ('TD3215');
INSERT INTO Meter (MeterID) VALUES ('TD3128');
INSERT INTO Meter (MeterID) VALUES ('TD3022');
INSERT INTO Meter (MeterID) VALUES ('TD3018');
INSERT INTO Meter (MeterID) VALUES ('TD3026');
INSERT INTO Meter (MeterID) VALUES ('TD3261');
