-- Rows the start of 001 and the jobs of 002 read. The licence row is the demo serial the code knows.
insert into quadalin.ELS_Config values ('0-0-0', 'Demo', 0, 0, 0, 0, 0, 1, now(), 'SYS');
insert into quadalin.EVT_Config values ('0-0-0', 1);
-- S4: language of the database texts (1, German, as the seeded texts); I8: database version,
-- at least 40100 (4.1.0) for 001 and 002 to start
insert into quadalin.ELS_VarConfig (S4, I8) values ('1', 40100);
insert into quadalin.Mandanten values (0, 'Mandant 0', now(), 'SYS');
insert into quadalin.Users values (1, 'DBA', 'Administrator', repeat('O', 60), now(), 'SYS', 0);
insert into quadalin.Stamm_Typen values ('01', 'Person', null, null, null, now(), 'SYS');
insert into quadalin.Transponder_Typen values ('01', 'Transponder');
insert into quadalin.ZE_Buchungen values (0, '-');
insert into quadalin.StammNrX values (0);
insert into quadalin.StammIndexNrX values (0);
insert into quadalin.DeviceNrX values (0);
insert into quadalin.GruppenNrX values (0);
insert into quadalin.Ereignis_LockNr values (0);
-- the event texts 002's areaconfigF itself inserts
insert into quadalin.Ereignis_Nummern values
 (227,'Doppelter Zutritt','Double access','Dubbel ingaan','Double accès','Double access','Double access','Double access','Double access',3,2,now(),'SYS'),
 (228,'Doppelter Austritt','Double exit','Dubbel uitgaan','Double départ','Double exit','Double exit','Double exit','Double exit',3,2,now(),'SYS'),
 (229,'Aufenthaltsdauer überschritten','Duration of stay exceeded','Tijdsduur verblijf overschreden','Durée du séjour est excéder','Duration of stay exceeded','Duration of stay exceeded','Duration of stay exceeded','Duration of stay exceeded',3,2,now(),'SYS'),
 (230,'Trigger(+): Personenanzahl','Trigger(+): Number of persons','Trigger(+): Personen','Trigger(+): Personnes','Trigger(+): Number of persons','Trigger(+): Number of persons','Trigger(+): Number of persons','Trigger(+): Number of persons',3,2,now(),'SYS');
-- the device types Get_Device_Typen (DEVICE1.5.vb) looks up, named as the code names them (the
-- comments of the type constants in 002's DC.vb; 0E, 20/21 and the Pro cylinders by their
-- constants in 001's DC.vb); codes the code names nowhere stay "Typ NN"
insert into quadalin.Device_Typen
  select t.DeviceTyp, coalesce(n.Beschreibung, 'Typ ' || t.DeviceTyp)
  from (select upper(lpad(to_hex(n), 2, '0'))
        from (select generate_series(4, 24) union all select generate_series(32, 34)
              union all select generate_series(49, 79)) s(n)) t(DeviceTyp)
  left join (values
    ('04', 'Handheld (Vendo 22-88)'), ('05', 'Handheld (FGR 100)'), ('06', 'Handheld (FGR 115)'),
    ('07', 'Handheld (LSG 200)'), ('08', 'Handheld (ELS3-Programmer)'),
    ('09', 'Handheld (VarioProg/SmartVario)'), ('0A', 'Analog-Modem'), ('0B', 'ISDN-TA'),
    ('0E', 'BUT-Leser'), ('11', 'Knaufzylinder'), ('12', 'Standgeraet MFS'),
    ('13', 'Lesesteuereinheit (1991)'), ('14', 'Standgeraet V.1.0, rev. 2'),
    ('15', 'Standgeraet INFORM-8'), ('16', 'Standgeraet Butler'), ('17', 'Standgeraet KDS'),
    ('18', 'PTG-Leser'), ('20', 'Schluessel BSL-PRO'), ('21', 'Schluessel BSL-PRO'),
    ('22', 'Schluessel BSL-PRO'), ('31', 'Leser an Standgeraet Cytrol V1'),
    ('32', 'Standgeraet Cytrol V1'), ('33', 'Leser an Standgeraet Cytrol V2'),
    ('34', 'Standgeraet Cytrol V2'), ('35', 'Leser an Standgeraet Cytrol V3'),
    ('36', 'Standgeraet Cytrol V3-Mifare'), ('3B', 'Leser an PTG-Modul ID60'),
    ('3C', 'PTG-Modul ID60'), ('3D', 'Leser an Standgeraet Cytrol V3 EINGANG'),
    ('3E', 'Standgeraet Cytrol V3 EINGANG'), ('3F', 'Standgeraet Cytrol V3'),
    ('40', 'Zylinder "Pro"'), ('41', 'Zylinder "Pro"'), ('42', 'Zylinder "Pro"'),
    ('43', 'Zylinder "Pro"'), ('49', 'Zylinder "Pro"'), ('4B', 'Zylinder "Pro"'),
    ('4D', 'Zylinder "Pro"'), ('4F', 'Zylinder "Pro" + Diagnostic')) n(DeviceTyp, Beschreibung)
  on n.DeviceTyp = t.DeviceTyp;
-- line 1, which the line server (002, elbemex.ini LineNr=1) and Read_Lines of 001 look up
insert into quadalin.Lines values (1, null, 'Linie 1', null, null, 0, 0, 0, 0, now(), 'SYS', 0);
-- holiday calendar 0, the standard a device gets when none is chosen (deviceF lists it as
-- <Standard>, the calendar lists skip it)
insert into quadalin.FTagKalender (FTagKalenderNr, Beschreibung, LetzteAenderung_am, LetzteAenderung_von, MandantNr)
  values (0, 'Standard', now(), 'SYS', 0);
-- holiday calendar 1, which a new device of the other types gets (Get_Default_FTagKalenderNr)
insert into quadalin.FTagKalender (FTagKalenderNr, Beschreibung, LetzteAenderung_am, LetzteAenderung_von, MandantNr)
  values (1, 'Kalender 1', now(), 'SYS', 0);
-- the area (TYP_AREA "FF"), named in the prompts of its dialogs
insert into quadalin.Device_Typen values ('FF', 'Bereich');
