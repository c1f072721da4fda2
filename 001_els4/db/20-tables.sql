-- Tables of owner quadalin, in the column order of the positional INSERTs in 001 and 002.
-- Generated once from the callers; edit here.

create table quadalin.ELS_Config (
  Kunden_SerienNr citext,
  Kunden_Name citext,
  Max_Personen integer,
  Max_User integer,
  Max_Mandanten integer,
  Max_Geraete integer,
  Optionen integer,
  AnlagenNr integer,
  Erstellt_am timestamp(3),
  Erstellt_von citext
);

create table quadalin.ELS_VarConfig (
  S1 citext,
  S2 citext,
  S3 citext,
  S4 citext,
  S5 citext,
  S6 citext,
  I4 citext,
  I5 citext,
  I6 citext,
  I7 citext,
  I8 citext,
  D1 timestamp(3),
  C1 citext,
  C2 citext,
  C3 citext,
  C4 citext,
  C5 citext,
  C6 citext,
  C7 citext,
  C8 citext
);

create table quadalin.EVT_Config (
  Kunden_SerienNr citext,
  AnlagenNr integer
);

create table quadalin.Mandanten (
  MandantNr integer,
  Beschreibung citext,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  primary key (MandantNr)
);

create table quadalin.MandantenDevice (
  DeviceNr integer,
  MandantNr integer,
  primary key (DeviceNr, MandantNr)
);

create table quadalin.MandantenStamm (
  StammNr integer,
  MandantNr integer,
  primary key (StammNr, MandantNr)
);

create table quadalin.Users (
  UserNr integer,
  user_name citext,
  Beschreibung citext,
  Zugriffsrechte citext,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  MandantNr integer,
  primary key (UserNr)
);

create table quadalin.User_OtherData (
  user_name citext,
  xx1 citext,
  xx2 integer,
  xx3 citext,
  xx4 citext,
  xx5 citext,
  primary key (user_name)
);

create table quadalin.Journal (
  LfdNr integer,
  Datum timestamp(3),
  SQL_Aktion citext,
  Vorgang citext,
  Bediener citext,
  MandantNr integer,
  primary key (LfdNr)
);

create sequence quadalin.journal_lfdnr_seq;
create trigger Journal_autoinc before insert on quadalin.Journal for each row execute function sa.fill_autoinc('lfdnr', 'quadalin.journal_lfdnr_seq');

create table quadalin.Lines (
  LineNr integer,
  PC_Name citext,
  Beschreibung citext,
  LX_C1 citext,
  LX_C2 citext,
  LX_I1 integer,
  LX_I2 integer,
  LX_S1 integer,
  LX_S2 integer,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  MandantNr integer,
  primary key (LineNr)
);

create table quadalin.OnlineStat (
  DeviceNr integer,
  Datum timestamp(3),
  Status citext,
  Version citext,
  primary key (DeviceNr)
);

create table quadalin.OnlineCmd (
  LfdNr integer,
  Prioritaet integer,
  LineNr integer,
  Datum timestamp(3),
  Kommando citext,
  DeviceNr integer,
  StammNr integer,
  Parameter citext,
  primary key (LfdNr)
);

create sequence quadalin.onlinecmd_lfdnr_seq;
create trigger OnlineCmd_autoinc before insert on quadalin.OnlineCmd for each row execute function sa.fill_autoinc('lfdnr', 'quadalin.onlinecmd_lfdnr_seq');

create table quadalin.OnlineCmd_Failed (
  LfdNr integer,
  Datum timestamp(3),
  Kommando citext,
  DeviceNr integer,
  StammNr integer,
  Parameter citext,
  primary key (LfdNr)
);

create sequence quadalin.onlinecmd_failed_lfdnr_seq;
create trigger OnlineCmd_Failed_autoinc before insert on quadalin.OnlineCmd_Failed for each row execute function sa.fill_autoinc('lfdnr', 'quadalin.onlinecmd_failed_lfdnr_seq');

create table quadalin.Device_Typen (
  DeviceTyp citext,
  Beschreibung citext,
  primary key (DeviceTyp)
);

-- in the column order of Insert_Device_Dummy's insert (DEVICE1.8.vb): the event groups
-- (SP_EreigLogs, 16 flags) before the events (SP_Ereignis, 256 flags)
create table quadalin.Devices (
  DeviceNr integer,
  DeviceTyp citext,
  DeviceSerienNr citext,
  LeserNr citext,
  TCP_HostAdresse citext,
  TCP_HostPort citext,
  Beschreibung citext,
  LineNr integer,
  Max_Transponder integer,
  FTagKalenderNr integer,
  DX_S0 integer,
  DX_S1 integer,
  DX_S2 integer,
  DX_S3 integer,
  DX_S4 integer,
  DX_I1 integer,
  DX_I2 integer,
  DX_I3 integer,
  DX_I4 integer,
  DX_T1 citext,
  DX_T2 citext,
  DX_T3 citext,
  ZeitzonenNr integer,
  DX_C1 citext,
  DX_C2 citext,
  DX_C3 citext,
  AreaDeviceNr integer,
  Status integer,
  ZE_Buchung integer,
  SP_EreigLogs citext,
  SP_Ereignis citext,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  MandantNr integer,
  primary key (DeviceNr)
);

create table quadalin.DeviceNrX (
  DeviceNr integer
);

create table quadalin.Device_Zuordnung (
  HandheldNr integer,
  DeviceNr integer,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  primary key (HandheldNr, DeviceNr)
);

create table quadalin.Device_Rechte (
  StammNr integer,
  DeviceNr integer,
  ZeitzonenNr integer,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  sBytes citext,
  primary key (StammNr, DeviceNr)
);

create table quadalin.Device_TempRechte (
  LfdNr integer,
  DeviceNr integer,
  StammNr integer,
  ZeitzonenNr integer,
  ZeitzonenNrZuvor citext,
  Gueltig_von timestamp(3),
  Gueltig_bis timestamp(3),
  gu_von_aktivieren integer,
  gu_bis_deaktivieren integer,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  MandantNr integer,
  primary key (LfdNr)
);

create sequence quadalin.device_temprechte_lfdnr_seq;
create trigger Device_TempRechte_autoinc before insert on quadalin.Device_TempRechte for each row execute function sa.fill_autoinc('lfdnr', 'quadalin.device_temprechte_lfdnr_seq');

create table quadalin.Device_History (
  LetzteAenderung_am timestamp(3),
  DeviceTypSNr citext,
  LeserNr citext,
  Beschreibung citext,
  DeviceNr integer,
  ZE_Buchung integer,
  LetzteAenderung_von citext,
  MandantNr integer
);

create table quadalin.Device_OtherData (
  DeviceNr integer,
  DeviceTyp citext,
  DeviceSerienNr citext,
  LeserIdx integer,
  Beschreibung citext,
  KBez20 citext,
  ZE_Buchung integer,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  MandantNr integer,
  DXOD_S1 integer,
  DXOD_S2 integer,
  primary key (DeviceNr, LeserIdx)
);

create table quadalin.Device_GpZuordnung (
  GruppenNr integer,
  DeviceNr integer,
  ZeitzonenNr integer,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  MandantNr integer,
  primary key (GruppenNr, DeviceNr)
);

create table quadalin.Gruppen (
  GruppenNr integer,
  Beschreibung citext,
  GP_S1 integer,
  GP_S2 integer,
  GP_S3 integer,
  GP_S4 integer,
  GP_S5 integer,
  GP_I1 integer,
  GP_I2 integer,
  GP_I3 integer,
  GP_I4 integer,
  GP_I5 integer,
  GP_T1 citext,
  GP_T2 citext,
  GP_C1 citext,
  GP_C2 citext,
  GP_C3 citext,
  GP_C4 citext,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  MandantNr integer,
  primary key (GruppenNr)
);

create table quadalin.GruppenNrX (
  GruppenNr integer
);

create table quadalin.Gruppen_Zuordnung (
  StammNr integer,
  GruppenNr integer,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  MandantNr integer,
  primary key (StammNr, GruppenNr)
);

create table quadalin.Zeitzonen (
  ZeitzonenNr integer,
  Beschreibung citext,
  ZeitenString citext,
  ZeitenString2 citext,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  MandantNr integer,
  primary key (ZeitzonenNr)
);

create table quadalin.FTagKalender (
  FTagKalenderNr integer,
  Beschreibung citext,
  FeiertageDesc1 citext,
  FeiertageDesc2 citext,
  FeiertageDesc3 citext,
  FeiertageDesc4 citext,
  FeiertageOk citext,
  TagMonat citext,
  FTagBewegNr citext,
  FTagNextYearOk citext,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  MandantNr integer,
  primary key (FTagKalenderNr)
);

create table quadalin.Feiertage (
  FeiertagsNr integer,
  Beschreibung citext,
  Datum timestamp(3),
  FTagKalenderNr integer,
  FTagNextYearOk integer,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  MandantNr integer,
  primary key (FeiertagsNr)
);

create sequence quadalin.feiertage_feiertagsnr_seq;
create trigger Feiertage_autoinc before insert on quadalin.Feiertage for each row execute function sa.fill_autoinc('feiertagsnr', 'quadalin.feiertage_feiertagsnr_seq');

create table quadalin.Ferientage (
  FerienNr integer,
  Beschreibung citext,
  DatumVon date,
  DatumBis date,
  FTagKalenderNr integer,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  MandantNr integer,
  primary key (FerienNr)
);

create sequence quadalin.ferientage_feriennr_seq;
create trigger Ferientage_autoinc before insert on quadalin.Ferientage for each row execute function sa.fill_autoinc('feriennr', 'quadalin.ferientage_feriennr_seq');

create table quadalin.Sommerzeit (
  EinDatum timestamp(3),
  AusDatum timestamp(3),
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  MandantNr integer
);

create table quadalin.SPS_Config (
  SPS_ConfigNr integer,
  Beschreibung citext,
  E1_Beschreibung citext,
  E2_Beschreibung citext,
  E3_Beschreibung citext,
  E4_Beschreibung citext,
  A1_Beschreibung citext,
  A2_Beschreibung citext,
  A3_Beschreibung citext,
  A4_Beschreibung citext,
  TAB_VZ citext,
  TAB_UND citext,
  TAB_UNDINV citext,
  TAB_ODER citext,
  TAB_ODERINV citext,
  Z1_Edit_Ok citext,
  Z2_Edit_Ok citext,
  Z3_Edit_Ok citext,
  Z4_Edit_Ok citext,
  Z1_Beschreibung citext,
  Z2_Beschreibung citext,
  Z3_Beschreibung citext,
  Z4_Beschreibung citext,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  primary key (SPS_ConfigNr)
);

create table quadalin.SPS_Config_OEM (
  SPS_ConfigNr_OEM citext,
  Beschreibung citext,
  E_Beschreibung citext,
  A_Beschreibung citext,
  ZeitzonenNr citext,
  Z1 citext,
  Z2 citext,
  Z3 citext,
  Z4 citext,
  Z66 citext,
  Z1_Edit_Ok citext,
  Z2_Edit_Ok citext,
  Z3_Edit_Ok citext,
  Z4_Edit_Ok citext,
  Z1_Beschreibung citext,
  Z2_Beschreibung citext,
  Z3_Beschreibung citext,
  Z4_Beschreibung citext,
  ZM_Eingaenge citext,
  ZM_Ausgaenge citext,
  SPS_I1 citext,
  SPS_I2 citext,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  HexData citext,
  primary key (SPS_ConfigNr_OEM)
);

create table quadalin.SPS_Config_ACM (
  SPS_ConfigNr_ACM citext,
  Beschreibung citext,
  E_Beschreibung citext,
  A_Beschreibung citext,
  Z66 citext,
  HexData citext,
  Z1_Edit citext,
  Z2_Edit citext,
  Z3_Edit citext,
  Z4_Edit citext,
  Z1_Beschreibung citext,
  Z2_Beschreibung citext,
  Z3_Beschreibung citext,
  Z4_Beschreibung citext,
  ExternalReaders integer,
  SPS_S1 integer,
  SPS_S2 integer,
  SPS_I1 integer,
  SPS_I2 integer,
  SPS_C1 citext,
  SPS_C2 citext,
  SPS_C3 citext,
  SPS_C4 citext,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  primary key (SPS_ConfigNr_ACM)
);

create table quadalin.MFS_SPS_Zuordnung (
  DeviceNr integer,
  SPS_ConfigNr integer,
  ZeitzonenNr integer,
  Z1 integer,
  Z2 integer,
  Z3 integer,
  Z4 integer,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  primary key (DeviceNr)
);

create table quadalin.OEM_SPS_Zuordnung (
  DeviceNr integer,
  SPS_ConfigNr_OEM citext,
  ZeitzonenNr integer,
  Z1 integer,
  Z2 integer,
  Z3 integer,
  Z4 integer,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  primary key (DeviceNr)
);

create table quadalin.ACM_SPS_Zuordnung (
  DeviceNr integer,
  SPS_ConfigNr_ACM citext,
  Z66 citext,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  primary key (DeviceNr)
);

create table quadalin.IO_Device_Zuordnung (
  I_DeviceNr integer,
  Eingang integer,
  O_DeviceNr integer,
  Ausgang integer,
  Oeffner integer,
  Zeitdauer integer,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext
);

create table quadalin.IO_Device_InputDesc (
  DeviceNr integer,
  Eingang integer,
  Beschreibung citext,
  primary key (DeviceNr, Eingang)
);

create table quadalin.IO_Device_OutputDesc (
  DeviceNr integer,
  Ausgang integer,
  Beschreibung citext,
  primary key (DeviceNr, Ausgang)
);

create table quadalin.IO_ZE_Device_Zuordnung (
  O_DeviceNr integer,
  Ausgang integer,
  ZeitzonenNr integer
);

create table quadalin.Stamm_Typen (
  StammTyp citext,
  Beschreibung citext,
  Feld1 citext,
  Feld2 citext,
  Feld3 citext,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  primary key (StammTyp)
);

create table quadalin.Transponder_Typen (
  TransponderTyp citext,
  Beschreibung citext,
  primary key (TransponderTyp)
);

create table quadalin.Stamms (
  StammNr integer,
  StammTyp citext,
  TransponderTyp citext,
  TransponderSNr citext,
  KartenNr citext,
  Name citext,
  Vorname citext,
  Feld1 citext,
  Feld2 citext,
  Feld3 citext,
  AreaDeviceNr integer,
  Erstellt_am timestamp(3),
  ST_X1 citext,
  ST_X2 citext,
  ST_X3 citext,
  ST_X4 citext,
  ST_X5 citext,
  ST_X6 citext,
  gesperrt integer,
  Gueltig_von timestamp(3),
  Gueltig_bis timestamp(3),
  gu_von_aktivieren integer,
  ZE_Buchung_Ok integer,
  ST_S1 integer,
  ST_S2 integer,
  ST_I1 integer,
  ST_I2 integer,
  ST_C1 citext,
  ST_C2 citext,
  ST_T1 citext,
  ST_T2 citext,
  ST_C3 citext,
  ST_C4 citext,
  Bemerkung citext,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  MandantNr integer,
  primary key (StammNr)
);

create table quadalin.StammNrX (
  StammNr integer
);

create table quadalin.StammIndexNrX (
  IndexNr integer
);

create table quadalin.Stamm_History (
  LetzteAenderung_am timestamp(3),
  TransponderTypSNr citext,
  KartenNr citext,
  Name citext,
  Vorname citext,
  StammNr integer,
  StammTyp citext,
  ZE_Buchung_Ok integer,
  LetzteAenderung_von citext,
  MandantNr integer
);

create table quadalin.Stamm_OtherData (
  StammNr integer,
  STOD_I1 integer,
  STOD_I2 integer,
  STOD_C3 citext,
  STOD_T1 timestamp(3),
  STOD_C1 citext,
  STOD_C2 citext,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  MandantNr integer,
  primary key (StammNr)
);

create table quadalin.Stamm_PicData (
  StammNr integer,
  PicFile_Name citext,
  PicFile_Len integer,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  PicData_01 text,
  PicData_02 text,
  PicData_03 text,
  PicData_04 text,
  PicData_05 text,
  PicData_06 text,
  PicData_07 text,
  PicData_08 text,
  primary key (StammNr)
);

create table quadalin.Stamm_PicDataX (
  StammNr integer,
  BlockNr integer,
  PicData text,
  primary key (StammNr, BlockNr)
);

create table quadalin.Stamm_GueltigX (
  StammNr integer,
  Gueltig_von timestamp(3),
  Gueltig_bis timestamp(3),
  primary key (StammNr, Gueltig_von)
);

create table quadalin.Stamm_Blacklist (
  TransponderTypSNr citext,
  DeInitialisiert integer,
  NameVorname citext,
  Programmiert_am timestamp(3),
  Prog_Gueltig_bis timestamp(3),
  ST_S2 integer,
  ST_T1 citext,
  ST_T2 citext,
  IndexNr integer,
  BL_TS citext,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  MandantNr integer,
  primary key (TransponderTypSNr)
);

create table quadalin.Aufenthalt (
  StammNr integer,
  Datum timestamp(3),
  DeviceNr integer,
  DeviceTyp citext,
  DeviceSerienNr citext,
  LeserNr citext,
  DV_Beschreibung citext,
  RaumzonenNr integer,
  RZ_Beschreibung citext,
  Name_Vorname citext,
  TransponderTyp citext,
  TransponderSNr citext,
  KartenNr citext,
  primary key (StammNr)
);

create table quadalin.HandheldCmd (
  LfdNr integer,
  Datum timestamp(3),
  Kommando citext,
  HandheldNr integer,
  DeviceNr integer,
  StammNr integer,
  Parameter citext,
  primary key (LfdNr)
);

create sequence quadalin.handheldcmd_lfdnr_seq;
create trigger HandheldCmd_autoinc before insert on quadalin.HandheldCmd for each row execute function sa.fill_autoinc('lfdnr', 'quadalin.handheldcmd_lfdnr_seq');

create table quadalin.HandheldStamm (
  HandheldNr integer,
  StammNr integer,
  primary key (HandheldNr, StammNr)
);

create table quadalin.Ereignisse (
  LfdNr integer,
  SystemDatum timestamp(3),
  EreignisDatum timestamp(3),
  EreignisNr integer,
  EreignisLogNr integer,
  DeviceNr integer,
  DeviceTyp citext,
  DeviceSerienNr citext,
  LeserNr citext,
  DeviceDesc citext,
  StammNr integer,
  TransponderTyp citext,
  TransponderSNr citext,
  KartenNr citext,
  EreignisInfoNr integer,
  ZE_Buchung integer,
  MandantNr integer,
  UniqueCheck citext,
  primary key (LfdNr)
);

create sequence quadalin.ereignisse_lfdnr_seq;
create trigger Ereignisse_autoinc before insert on quadalin.Ereignisse for each row execute function sa.fill_autoinc('lfdnr', 'quadalin.ereignisse_lfdnr_seq');

create table quadalin.Ereignis_Nummern (
  EreignisNr integer,
  Beschreibung_1 citext,
  Beschreibung_2 citext,
  Beschreibung_3 citext,
  Beschreibung_4 citext,
  Beschreibung_5 citext,
  Beschreibung_6 citext,
  Beschreibung_7 citext,
  Beschreibung_8 citext,
  EreignisLogNr integer,
  EreignisKlasse integer,
  LetzteAenderung_am timestamp(3),
  LetzteAenderung_von citext,
  primary key (EreignisNr)
);

create table quadalin.Ereignis_Infos (
  EreignisInfoNr integer,
  EreignisDatum timestamp(3),
  StammNr integer,
  KartenNr citext,
  EreignisInfo citext,
  MandantNr integer,
  primary key (EreignisInfoNr)
);

create sequence quadalin.ereignis_infos_ereignisinfonr_seq;
create trigger Ereignis_Infos_autoinc before insert on quadalin.Ereignis_Infos for each row execute function sa.fill_autoinc('ereignisinfonr', 'quadalin.ereignis_infos_ereignisinfonr_seq');

create table quadalin.Ereignis_Info_Devices (
  EreignisInfoNr integer,
  DeviceNr integer,
  primary key (EreignisInfoNr, DeviceNr)
);

-- granted and revoked with the history rights (USER1.vb Grant_Chk_Access); Ereignisse.EreignisLogNr points here
create table quadalin.Ereignis_Logs (
  EreignisLogNr integer,
  primary key (EreignisLogNr)
);

create table quadalin.Ereignis_LockNr (
  LockNr integer
);

create table quadalin.ZE_Buchungen (
  ZE_Buchung integer,
  Beschreibung citext,
  primary key (ZE_Buchung)
);

create table quadalin.ZE_TransferDaten (
  LfdNr integer,
  Daten citext,
  primary key (LfdNr)
);

create sequence quadalin.ze_transferdaten_lfdnr_seq;
create trigger ZE_TransferDaten_autoinc before insert on quadalin.ZE_TransferDaten for each row execute function sa.fill_autoinc('lfdnr', 'quadalin.ze_transferdaten_lfdnr_seq');

create table quadalin.TEMP_Stamms (
  StammNr integer,
  primary key (StammNr)
);

create table quadalin.TEMP_StammNr (
  StammNr integer,
  primary key (StammNr)
);

create table quadalin.TEMP_ZE_Ereignisse (
  EreignisInfo citext,
  StammNr integer,
  EreignisDatum timestamp(3),
  LfdNr integer,
  RecIdx citext,
  primary key (EreignisInfo, StammNr, EreignisDatum, LfdNr)
);
