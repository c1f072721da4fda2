-- Views of owner quadalin, with the columns their readers in 001 and 002 select.

create view quadalin.VELS_Config as select * from quadalin.ELS_Config;
create view quadalin.VMandanten as select * from quadalin.Mandanten;

create view quadalin.VUsers as
  select u.*, m.Beschreibung as MNDT_Beschreibung
  from quadalin.Users u left join quadalin.Mandanten m on m.MandantNr = u.MandantNr;

-- VStamms in the column order stammF reads it with "*" (ar(1..39)): the type's text third, the
-- transponder type's text sixth, the transponder mode ST_S1 26th, the index ST_S2 27th, DADZ
-- ST_I1 28th, the programming time ST_T1 32nd and its validity ST_T2 33rd
create view quadalin.VStamms as
  select s.StammNr, s.StammTyp, st.Beschreibung as ST_Beschreibung, s.TransponderTyp,
         s.TransponderSNr, tt.Beschreibung as TT_Beschreibung, s.KartenNr, s.Name, s.Vorname,
         s.Feld1, s.Feld2, s.Feld3, s.AreaDeviceNr, s.Erstellt_am, s.ST_X1, s.ST_X2, s.ST_X3,
         s.ST_X4, s.ST_X5, s.ST_X6, s.gesperrt, s.Gueltig_von, s.Gueltig_bis, s.gu_von_aktivieren,
         s.ZE_Buchung_ok, s.ST_S1, s.ST_S2, s.ST_I1, s.ST_I2, s.ST_C1, s.ST_C2, s.ST_T1, s.ST_T2,
         s.ST_C3, s.ST_C4, s.Bemerkung, s.LetzteAenderung_am, s.LetzteAenderung_von, s.MandantNr
  from quadalin.Stamms s
  left join quadalin.Transponder_Typen tt on tt.TransponderTyp = s.TransponderTyp
  left join quadalin.Stamm_Typen st on st.StammTyp = s.StammTyp;

-- VDevices in the column order deviceF reads it with "*" (ar(1..36)): the type's text third,
-- the modem's last programming DX_T2 (DXT2_IDX) 24th, the event groups (SP_L_IDX) 32nd and the
-- events (SP_E_IDX) 33rd, the mandant 36th
create view quadalin.VDevices as
  select d.DeviceNr, d.DeviceTyp, dt.Beschreibung as DT_Beschreibung, d.DeviceSerienNr, d.LeserNr,
         d.TCP_HostAdresse, d.TCP_HostPort, d.Beschreibung, d.LineNr, d.Max_Transponder,
         d.FTagKalenderNr, d.DX_S0, d.DX_S1, d.DX_S2, d.DX_S3, d.DX_S4, d.DX_I1, d.DX_I2, d.DX_I3,
         d.DX_I4, d.DX_T3, d.ZeitzonenNr, d.DX_T1, d.DX_T2, d.DX_C1, d.DX_C2, d.DX_C3,
         d.AreaDeviceNr, d.Status, d.ZE_Buchung, z.HandheldNr, d.SP_EreigLogs, d.SP_Ereignis,
         d.LetzteAenderung_am, d.LetzteAenderung_von, d.MandantNr
  from quadalin.Devices d
  left join quadalin.Device_Typen dt on dt.DeviceTyp = d.DeviceTyp
  left join quadalin.Device_Zuordnung z on z.DeviceNr = d.DeviceNr;

create view quadalin.VDevice_Zuordnung as
  select d.*, dt.Beschreibung as DT_Beschreibung, z.HandheldNr,
         zd.DeviceTyp as ZuoDeviceTyp, zd.Beschreibung as ZuoDeviceDesc
  from quadalin.Devices d
  left join quadalin.Device_Typen dt on dt.DeviceTyp = d.DeviceTyp
  left join quadalin.Device_Zuordnung z on z.DeviceNr = d.DeviceNr
  left join quadalin.Devices zd on zd.DeviceNr = z.HandheldNr;

create view quadalin.VDevice_Zuordnung2 as
  select d.*, dt.Beschreibung as DT_Beschreibung, z.HandheldNr,
         zd.DeviceTyp as ZuoDeviceTyp, zd.Beschreibung as ZuoDeviceDesc
  from quadalin.Device_Zuordnung z
  join quadalin.Devices d on d.DeviceNr = z.DeviceNr
  join quadalin.Devices zd on zd.DeviceNr = z.HandheldNr
  left join quadalin.Device_Typen dt on dt.DeviceTyp = d.DeviceTyp;

create view quadalin.VDevice_Rechte as
  select r.StammNr, r.DeviceNr, r.ZeitzonenNr, r.LetzteAenderung_am, r.LetzteAenderung_von, r.sBytes,
         s.KartenNr, s.Name, s.Vorname, s.StammTyp, s.TransponderTyp, s.TransponderSNr, s.gesperrt,
         s.Gueltig_von, s.Gueltig_bis, s.ST_S1, s.ST_S2, s.ST_T1, s.ST_T2, s.ST_I1, s.ST_I2,
         s.Feld1, s.Feld2, s.Feld3, s.Bemerkung, s.MandantNr as StammMandantNr,
         tt.Beschreibung as TT_Beschreibung, st.Beschreibung as ST_Beschreibung,
         d.DeviceTyp, d.LeserNr, d.Beschreibung, d.Beschreibung as Device_Beschreibung, d.DX_S2, d.DX_I4,
         d.Max_Transponder, d.Status, d.MandantNr, z.HandheldNr, zz.Beschreibung as ZZonen_Beschreibung
  from quadalin.Device_Rechte r
  join quadalin.Stamms s on s.StammNr = r.StammNr
  join quadalin.Devices d on d.DeviceNr = r.DeviceNr
  left join quadalin.Transponder_Typen tt on tt.TransponderTyp = s.TransponderTyp
  left join quadalin.Stamm_Typen st on st.StammTyp = s.StammTyp
  left join quadalin.Device_Zuordnung z on z.DeviceNr = d.DeviceNr
  left join quadalin.Zeitzonen zz on zz.ZeitzonenNr = r.ZeitzonenNr;

create view quadalin.VDevice_TempRechte as
  select t.*, t.Gueltig_von as TempGueltigVon, t.Gueltig_bis as TempGueltigBis,
         t.gu_von_aktivieren as TempGuVonAktivieren, t.gu_bis_deaktivieren as TempGuBisDeaktivieren,
         d.MandantNr as DeviceMandantNr, d.LineNr, s.gesperrt,
         s.Gueltig_von as StammGueltigVon, s.Gueltig_bis as StammGueltigBis
  from quadalin.Device_TempRechte t
  join quadalin.Devices d on d.DeviceNr = t.DeviceNr
  join quadalin.Stamms s on s.StammNr = t.StammNr;

create view quadalin.VGruppen as
  select g.*, m.Beschreibung as Mandant_Beschreibung
  from quadalin.Gruppen g left join quadalin.Mandanten m on m.MandantNr = g.MandantNr;

create view quadalin.VGruppen_Zuordnung as
  select gz.*, g.Beschreibung, g.Beschreibung as Gruppen_Beschreibung, g.GP_C4, m.Beschreibung as Mandant_Beschreibung
  from quadalin.Gruppen_Zuordnung gz
  join quadalin.Gruppen g on g.GruppenNr = gz.GruppenNr
  left join quadalin.Mandanten m on m.MandantNr = gz.MandantNr;

create view quadalin.VDevice_GpZuordnung as
  select dg.*, d.DeviceTyp, d.LeserNr, d.DX_S4, d.Beschreibung as Device_Beschreibung,
         d.MandantNr as Device_MandantNr, zz.Beschreibung as Zeitzone_Beschreibung, g.Beschreibung
  from quadalin.Device_GpZuordnung dg
  join quadalin.Devices d on d.DeviceNr = dg.DeviceNr
  left join quadalin.Gruppen g on g.GruppenNr = dg.GruppenNr
  left join quadalin.Zeitzonen zz on zz.ZeitzonenNr = dg.ZeitzonenNr;

-- the groups of areas: a group holds areas (type FF), the view gives each area's member devices
-- (Device_Zuordnung, HandheldNr = the area) with the group's time zone
create view quadalin.VDevice_BE_GpZuordnung as
  select dg.GruppenNr, z.DeviceNr, dg.ZeitzonenNr, dg.LetzteAenderung_am, dg.LetzteAenderung_von,
         dg.MandantNr, d.DeviceTyp, d.MandantNr as Device_MandantNr, g.Beschreibung, g.GP_C4,
         m.Beschreibung as Mandant_Beschreibung
  from quadalin.Device_GpZuordnung dg
  join quadalin.Device_Zuordnung z on z.HandheldNr = dg.DeviceNr
  join quadalin.Devices d on d.DeviceNr = z.DeviceNr
  join quadalin.Gruppen g on g.GruppenNr = dg.GruppenNr
  left join quadalin.Mandanten m on m.MandantNr = g.MandantNr;

create view quadalin.VStamms_GpZuordnung as
  select gz.StammNr, gz.GruppenNr, dg.DeviceNr, dg.ZeitzonenNr, s.AreaDeviceNr
  from quadalin.Gruppen_Zuordnung gz
  join quadalin.Device_GpZuordnung dg on dg.GruppenNr = gz.GruppenNr
  join quadalin.Stamms s on s.StammNr = gz.StammNr;

-- the persons of groups of areas with the areas' member devices (as VDevice_BE_GpZuordnung), the
-- area as HandheldNr and as AreaDeviceNr, which GRUPPE1 filters by the area
create view quadalin.VStamms_BE_GpZuordnung as
  select gz.StammNr, gz.GruppenNr, z.DeviceNr, dg.ZeitzonenNr, z.HandheldNr as AreaDeviceNr, s.MandantNr,
         d.DeviceTyp, z.HandheldNr
  from quadalin.Gruppen_Zuordnung gz
  join quadalin.Device_GpZuordnung dg on dg.GruppenNr = gz.GruppenNr
  join quadalin.Device_Zuordnung z on z.HandheldNr = dg.DeviceNr
  join quadalin.Stamms s on s.StammNr = gz.StammNr
  join quadalin.Devices d on d.DeviceNr = z.DeviceNr;

create view quadalin.VStamms_GueltigX as
  select s.StammNr, s.TransponderTyp, s.gesperrt, s.Gueltig_von, s.Gueltig_bis, s.Gueltig_bis as StammGueltigBis,
         s.gu_von_aktivieren, s.MandantNr, s.LetzteAenderung_am, s.LetzteAenderung_von,
         gx.Gueltig_von as GueltigXVon, gx.Gueltig_bis as GueltigXBis
  from quadalin.Stamms s join quadalin.Stamm_GueltigX gx on gx.StammNr = s.StammNr;

create view quadalin.VEreignisse as
  select e.*, ei.EreignisInfo
  from quadalin.Ereignisse e left join quadalin.Ereignis_Infos ei on ei.EreignisInfoNr = e.EreignisInfoNr;

create view quadalin.VEreignis_Info_Devices as
  select eid.*, d.DeviceTyp, d.LeserNr, d.Beschreibung, d.MandantNr
  from quadalin.Ereignis_Info_Devices eid join quadalin.Devices d on d.DeviceNr = eid.DeviceNr;

create view quadalin.VIO_Device_Zuordnung as
  select io.*, di.Beschreibung as I_Beschreibung, dx.Beschreibung as O_Beschreibung, di.LineNr
  from quadalin.IO_Device_Zuordnung io
  left join quadalin.Devices di on di.DeviceNr = io.I_DeviceNr
  left join quadalin.Devices dx on dx.DeviceNr = io.O_DeviceNr;

create view quadalin.VMandantenDevice as
  select md.*, d.DeviceTyp, d.DeviceSerienNr, d.LeserNr, d.Beschreibung, dt.Beschreibung as DT_Beschreibung
  from quadalin.MandantenDevice md
  join quadalin.Devices d on d.DeviceNr = md.DeviceNr
  left join quadalin.Device_Typen dt on dt.DeviceTyp = d.DeviceTyp;

create view quadalin.VMandantenStamm as
  select ms.*, s.Name, s.Vorname, s.KartenNr, s.TransponderTyp, s.TransponderSNr, m.Beschreibung
  from quadalin.MandantenStamm ms
  join quadalin.Stamms s on s.StammNr = ms.StammNr
  left join quadalin.Mandanten m on m.MandantNr = ms.MandantNr;

-- domtronic: the same rows under the second privileged owner (DEVICE2, STAMM1.7, trsprogcheckF).
create view domtronic.Stamms as select * from quadalin.Stamms;
create view domtronic.Devices as select * from quadalin.Devices;
create view domtronic.Stamm_Blacklist as select * from quadalin.Stamm_Blacklist;
create view domtronic.Device_Rechte as select * from quadalin.Device_Rechte;
create view domtronic.Device_Zuordnung as select * from quadalin.Device_Zuordnung;
create view domtronic.VDevices as select * from quadalin.VDevices;
create view domtronic.VDevice_Rechte as select * from quadalin.VDevice_Rechte;
create view domtronic.VDevice_Zuordnung as select * from quadalin.VDevice_Zuordnung;
create view domtronic.VStamms_GpZuordnung as select * from quadalin.VStamms_GpZuordnung;

-- sys.sysuserperms of SQL Anywhere: the login roles (upper case), DBA authority from the role sa_dba.
create view sys.sysuserperms as
  select upper(r.rolname)::citext as user_name,
         case when pg_has_role(r.oid, 'sa_dba', 'member') then 'Y' else 'N' end::citext as dbaauth,
         'N'::citext as user_group
  from pg_roles r
  where r.rolcanlogin and not r.rolsuper and r.rolname !~ '^pg_';
