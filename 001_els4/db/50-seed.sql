-- Rows the start of 001 and the jobs of 002 read. The licence row is the demo serial the code knows.
insert into quadalin.ELS_Config values ('0-0-0', 'Demo', 0, 0, 0, 0, 0, 1, now(), 'SYS');
insert into quadalin.EVT_Config values ('0-0-0', 1);
-- S4: language of the database texts (1, German, as the seeded texts); I8: database version,
-- at least 40100 (4.1.0) for 001 and 002 to start
insert into quadalin.ELS_VarConfig (S4, I8) values ('1', 40100);
insert into quadalin.Mandanten values (0, 'Mandant 0', now(), 'SYS');
insert into quadalin.Users values (1, 'DBA', 'Administrator', repeat('O', 60), now(), 'SYS', 0);
insert into quadalin.Stamm_Typen values ('01', 'Person', null, null, null, now(), 'SYS');
-- the free slots 00, 02-04 of the five types 0-4 that Datei > Eigenschaften fills in (propertiesF
-- Update_Stammtyp updates the slot's row)
insert into quadalin.Stamm_Typen values ('00', null, null, null, null, now(), 'SYS');
insert into quadalin.Stamm_Typen values ('02', null, null, null, null, now(), 'SYS');
insert into quadalin.Stamm_Typen values ('03', null, null, null, null, now(), 'SYS');
insert into quadalin.Stamm_Typen values ('04', null, null, null, null, now(), 'SYS');
-- the transponder types STAMM1 names (TTYP_*), as its comments name them; the new-person dialog
-- offers those the licence allows, the card-read list and Hitag-S programming name them
insert into quadalin.Transponder_Typen values ('00', 'Hitag2'), ('01', 'Hitag1'), ('02', 'Deister alt'),
 ('03', 'Deister neu'), ('0A', 'Butler'), ('0C', 'Hitag S'), ('2A', 'EM'), ('2B', 'EM'), ('FF', 'undefiniert');
insert into quadalin.ZE_Buchungen values (0, '-');
-- the bookings a device makes (Write_KomGeh: KO, GE, KG, DG; zeitauswF: 1 opens, 2 closes, 3 and 4
-- close and open)
insert into quadalin.ZE_Buchungen values (1, 'Kommen');
insert into quadalin.ZE_Buchungen values (2, 'Gehen');
insert into quadalin.ZE_Buchungen values (3, 'Kommen/Gehen');
insert into quadalin.ZE_Buchungen values (4, 'Dienstgang');
insert into quadalin.StammNrX values (0);
insert into quadalin.StammIndexNrX values (0);
-- Get_NextFreeDeviceNr hands out the number after this one: 10000, the first of the 5-digit numbers
-- that 002's area lists (areaconfigF, DEVICE2) keep
insert into quadalin.DeviceNrX values (9999);
insert into quadalin.GruppenNrX values (0);
insert into quadalin.Ereignis_LockNr values (0);
-- the event texts 002's areaconfigF itself inserts
insert into quadalin.Ereignis_Nummern values
 (227,'Doppelter Zutritt','Double access','Dubbel ingaan','Double accès','Double access','Double access','Double access','Double access',3,2,now(),'SYS'),
 (228,'Doppelter Austritt','Double exit','Dubbel uitgaan','Double départ','Double exit','Double exit','Double exit','Double exit',3,2,now(),'SYS'),
 (229,'Aufenthaltsdauer überschritten','Duration of stay exceeded','Tijdsduur verblijf overschreden','Durée du séjour est excéder','Duration of stay exceeded','Duration of stay exceeded','Duration of stay exceeded','Duration of stay exceeded',3,2,now(),'SYS'),
 (230,'Trigger(+): Personenanzahl','Trigger(+): Number of persons','Trigger(+): Personen','Trigger(+): Personnes','Trigger(+): Number of persons','Trigger(+): Number of persons','Trigger(+): Number of persons','Trigger(+): Number of persons',3,2,now(),'SYS');
-- 231, which areaconfigF also inserts
insert into quadalin.Ereignis_Nummern values
 (231,'Trigger(--): Personenanzahl','Trigger(--): Number of persons','Trigger(--): Personen','Trigger(--): Personnes','Trigger(--): Number of persons','Trigger(--): Number of persons','Trigger(--): Number of persons','Trigger(--): Number of persons',3,2,now(),'SYS');
-- the events Write_History (001 HISTORY1, 002 HISTORY) maps the device codes to and the line server
-- writes itself (256 unknown, 257 SetNoConnection, 258 the device answering again), worded as
-- the code words them there; EreignisLogNr as Read_EventDesc reads it: 0 system, 1 access (the
-- person is looked up, and on a booking device it is a time booking), 2 access attempt (the
-- person is looked up), 3 alarm, 4 other; columns 5 and 6 Spanish and Italian, 7 and 8 English
-- as areaconfigF writes them. EreignisKlasse is read by no code.
insert into quadalin.Ereignis_Nummern values
 (15,'Alarm Beginn','Alarm start','Alarm begin','Début d''alarme','Inicio de alarma','Inizio allarme','Alarm start','Alarm start',3,null,now(),'SYS'),
 (19,'Eingang','Input','Ingang','Entrée','Entrada','Ingresso','Input','Input',0,null,now(),'SYS'),
 (22,'ZK-Nummer','Access control number','Toegangscontrolenummer','Numéro de contrôle d''accès','Número de control de acceso','Numero controllo accessi','Access control number','Access control number',0,null,now(),'SYS'),
 (24,'System Inputerweiterung','System input extension','Systeem ingangsuitbreiding','Système extension d''entrées','Sistema ampliación de entradas','Sistema espansione ingressi','System input extension','System input extension',0,null,now(),'SYS'),
 (26,'System','System','Systeem','Système','Sistema','Sistema','System','System',0,null,now(),'SYS'),
 (27,'Geräte-Freigabezeit aktiviert','Device release time activated','Vrijgavetijd apparaat geactiveerd','Temps de libération de l''appareil activé','Tiempo de liberación del dispositivo activado','Tempo di sblocco del dispositivo attivato','Device release time activated','Device release time activated',0,null,now(),'SYS'),
 (29,'An- und Abmeldung als Leader / Alleinarbeiter','Log-on and log-off as leader / lone worker','Aan- en afmelding als leider / alleenwerker','Connexion et déconnexion comme leader / travailleur isolé','Registro de entrada y salida como líder / trabajador solitario','Accesso e uscita come leader / lavoratore isolato','Log-on and log-off as leader / lone worker','Log-on and log-off as leader / lone worker',4,null,now(),'SYS'),
 (35,'An- und Abmeldung als Leader / Alleinarbeiter','Log-on and log-off as leader / lone worker','Aan- en afmelding als leider / alleenwerker','Connexion et déconnexion comme leader / travailleur isolé','Registro de entrada y salida como líder / trabajador solitario','Accesso e uscita come leader / lavoratore isolato','Log-on and log-off as leader / lone worker','Log-on and log-off as leader / lone worker',4,null,now(),'SYS'),
 (96,'Ausgang 1','Output 1','Uitgang 1','Sortie 1','Salida 1','Uscita 1','Output 1','Output 1',4,null,now(),'SYS'),
 (97,'Ausgang 2','Output 2','Uitgang 2','Sortie 2','Salida 2','Uscita 2','Output 2','Output 2',4,null,now(),'SYS'),
 (98,'Ausgang 3','Output 3','Uitgang 3','Sortie 3','Salida 3','Uscita 3','Output 3','Output 3',4,null,now(),'SYS'),
 (99,'Ausgang 4','Output 4','Uitgang 4','Sortie 4','Salida 4','Uscita 4','Output 4','Output 4',4,null,now(),'SYS'),
 (100,'Eingang 1','Input 1','Ingang 1','Entrée 1','Entrada 1','Ingresso 1','Input 1','Input 1',4,null,now(),'SYS'),
 (101,'Eingang 2','Input 2','Ingang 2','Entrée 2','Entrada 2','Ingresso 2','Input 2','Input 2',4,null,now(),'SYS'),
 (102,'Eingang 3','Input 3','Ingang 3','Entrée 3','Entrada 3','Ingresso 3','Input 3','Input 3',4,null,now(),'SYS'),
 (103,'Eingang 4','Input 4','Ingang 4','Entrée 4','Entrada 4','Ingresso 4','Input 4','Input 4',4,null,now(),'SYS'),
 (104,'Eingang','Input','Ingang','Entrée','Entrada','Ingresso','Input','Input',4,null,now(),'SYS'),
 (105,'Ausgang','Output','Uitgang','Sortie','Salida','Uscita','Output','Output',4,null,now(),'SYS'),
 (128,'Transponder --> OK Relais 1','Transponder --> OK relay 1','Transponder --> OK relais 1','Transpondeur --> OK relais 1','Transpondedor --> OK relé 1','Transponder --> OK relè 1','Transponder --> OK relay 1','Transponder --> OK relay 1',1,null,now(),'SYS'),
 (129,'Lesevorgang abgelehnt (RF)','Reading rejected (RF)','Leesactie geweigerd (RF)','Lecture refusée (RF)','Lectura rechazada (RF)','Lettura rifiutata (RF)','Reading rejected (RF)','Reading rejected (RF)',2,null,now(),'SYS'),
 (151,'Unzulässige Abwesenheitsbuchung','Invalid absence booking','Ongeoorloofde afwezigheidsboeking','Pointage d''absence non autorisé','Fichaje de ausencia no permitido','Timbratura di assenza non consentita','Invalid absence booking','Invalid absence booking',2,null,now(),'SYS'),
 (164,'Alarm Ende','Alarm end','Alarm einde','Fin d''alarme','Fin de alarma','Fine allarme','Alarm end','Alarm end',3,null,now(),'SYS'),
 (174,'An- und Abmeldung als Leader / Alleinarbeiter','Log-on and log-off as leader / lone worker','Aan- en afmelding als leider / alleenwerker','Connexion et déconnexion comme leader / travailleur isolé','Registro de entrada y salida como líder / trabajador solitario','Accesso e uscita come leader / lavoratore isolato','Log-on and log-off as leader / lone worker','Log-on and log-off as leader / lone worker',4,null,now(),'SYS'),
 (175,'An- und Abmeldung als Leader / Alleinarbeiter','Log-on and log-off as leader / lone worker','Aan- en afmelding als leider / alleenwerker','Connexion et déconnexion comme leader / travailleur isolé','Registro de entrada y salida como líder / trabajador solitario','Accesso e uscita come leader / lavoratore isolato','Log-on and log-off as leader / lone worker','Log-on and log-off as leader / lone worker',4,null,now(),'SYS'),
 (176,'An- und Abmeldung als Leader / Alleinarbeiter','Log-on and log-off as leader / lone worker','Aan- en afmelding als leider / alleenwerker','Connexion et déconnexion comme leader / travailleur isolé','Registro de entrada y salida como líder / trabajador solitario','Accesso e uscita come leader / lavoratore isolato','Log-on and log-off as leader / lone worker','Log-on and log-off as leader / lone worker',4,null,now(),'SYS'),
 (177,'An- und Abmeldung als Leader / Alleinarbeiter','Log-on and log-off as leader / lone worker','Aan- en afmelding als leider / alleenwerker','Connexion et déconnexion comme leader / travailleur isolé','Registro de entrada y salida como líder / trabajador solitario','Accesso e uscita come leader / lavoratore isolato','Log-on and log-off as leader / lone worker','Log-on and log-off as leader / lone worker',4,null,now(),'SYS'),
 (178,'Block beendet','Block ended','Blok beëindigd','Bloc terminé','Bloque finalizado','Blocco terminato','Block ended','Block ended',4,null,now(),'SYS'),
 (183,'An- und Abmeldung als Leader / Alleinarbeiter','Log-on and log-off as leader / lone worker','Aan- en afmelding als leider / alleenwerker','Connexion et déconnexion comme leader / travailleur isolé','Registro de entrada y salida como líder / trabajador solitario','Accesso e uscita come leader / lavoratore isolato','Log-on and log-off as leader / lone worker','Log-on and log-off as leader / lone worker',4,null,now(),'SYS'),
 (184,'An- und Abmeldung als Leader / Alleinarbeiter','Log-on and log-off as leader / lone worker','Aan- en afmelding als leider / alleenwerker','Connexion et déconnexion comme leader / travailleur isolé','Registro de entrada y salida como líder / trabajador solitario','Accesso e uscita come leader / lavoratore isolato','Log-on and log-off as leader / lone worker','Log-on and log-off as leader / lone worker',4,null,now(),'SYS'),
 (218,'Relais 9 EIN','Relay 9 ON','Relais 9 AAN','Relais 9 MARCHE','Relé 9 ENCENDIDO','Relè 9 ON','Relay 9 ON','Relay 9 ON',4,null,now(),'SYS'),
 (219,'Relais 10 EIN','Relay 10 ON','Relais 10 AAN','Relais 10 MARCHE','Relé 10 ENCENDIDO','Relè 10 ON','Relay 10 ON','Relay 10 ON',4,null,now(),'SYS'),
 (220,'Relais 11 kurz EIN','Relay 11 short ON','Relais 11 kort AAN','Relais 11 court MARCHE','Relé 11 corto ENCENDIDO','Relè 11 breve ON','Relay 11 short ON','Relay 11 short ON',2,null,now(),'SYS'),
 (221,'Relais 12 kurz EIN','Relay 12 short ON','Relais 12 kort AAN','Relais 12 court MARCHE','Relé 12 corto ENCENDIDO','Relè 12 breve ON','Relay 12 short ON','Relay 12 short ON',4,null,now(),'SYS'),
 (256,'Unbekanntes Ereignis','Unknown event','Onbekende gebeurtenis','Événement inconnu','Evento desconocido','Evento sconosciuto','Unknown event','Unknown event',4,null,now(),'SYS'),
 (257,'Timeoutfehler','Timeout error','Time-outfout','Erreur de timeout','Error de tiempo de espera','Errore di timeout','Timeout error','Timeout error',0,null,now(),'SYS'),
 (258,'Statusabfrage','Status query','Statusopvraging','Interrogation d''état','Consulta de estado','Interrogazione di stato','Status query','Status query',0,null,now(),'SYS'),
 (280,'Aufzug','Elevator','Lift','Ascenseur','Ascensor','Ascensore','Elevator','Elevator',4,null,now(),'SYS'),
 (281,'Aufzug','Elevator','Lift','Ascenseur','Ascensor','Ascensore','Elevator','Elevator',4,null,now(),'SYS');
-- the other events the mappings name, where the code gives no wording: the number
insert into quadalin.Ereignis_Nummern
  select n, 'Ereignis ' || n, 'Event ' || n, 'Gebeurtenis ' || n, 'Événement ' || n, 'Evento ' || n,
         'Evento ' || n, 'Event ' || n, 'Event ' || n, k, null, now(), 'SYS'
  from (values
    (1,0), (2,0), (3,0), (4,0), (5,0), (6,0), (10,0), (11,0), (12,0), (13,0), (14,0), (16,0), (17,0), (18,0), (20,0), (21,0), (23,0), (25,0), (28,0), (30,0), (34,0), (48,0), (49,0), (50,0), (51,0), (52,0), (64,0), (65,0), (66,0), (67,0), (68,0), (69,0), (70,0), (71,0), (72,0), (73,0), (80,0), (81,0), (82,0), (83,0),
    (130,1), (131,1), (132,1), (133,1),
    (145,2), (146,2), (147,2), (148,2), (149,2), (150,2), (250,2),
    (162,4), (163,4), (165,4), (166,4), (167,4), (168,4), (179,4), (180,4), (181,4), (182,4), (194,4), (195,4), (198,4), (201,4), (202,4), (203,4), (204,4), (205,4), (206,4), (207,4), (210,4), (211,4), (234,4)
  ) v(n, k);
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
