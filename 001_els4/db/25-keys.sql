-- References the code relies on: a right needs its time zone (STAMM1.7 inserts a placeholder zone
-- first, Delete_Zeitzone expects -198 while rights refer to it); an event info's device row needs
-- the event info and the device (002 HISTORY ignores -194), and goes with the info (historyF's
-- Löschen deletes old infos, not these rows).
alter table quadalin.Device_Rechte add foreign key (ZeitzonenNr) references quadalin.Zeitzonen;
alter table quadalin.Ereignis_Info_Devices add foreign key (EreignisInfoNr) references quadalin.Ereignis_Infos on delete cascade;
alter table quadalin.Ereignis_Info_Devices add foreign key (DeviceNr) references quadalin.Devices;
-- A calendar's holidays and school holidays go with it (Delete_FTagKalender deletes only the
-- calendar, and a new one takes the lowest free number).
alter table quadalin.Feiertage add foreign key (FTagKalenderNr) references quadalin.FTagKalender on delete cascade;
alter table quadalin.Ferientage add foreign key (FTagKalenderNr) references quadalin.FTagKalender on delete cascade;
-- A device's readers and other data go with it (Delete_Device deletes its other tables, not
-- this one; a reader left behind could not be given to another device).
alter table quadalin.Device_OtherData add foreign key (DeviceNr) references quadalin.Devices on delete cascade;
-- So does an OEM or ACM door's module assignment (Delete_Device deletes only a type-12 door's
-- MFS_SPS_Zuordnung; one left behind is counted when the module is deleted at another door).
alter table quadalin.OEM_SPS_Zuordnung add foreign key (DeviceNr) references quadalin.Devices on delete cascade;
alter table quadalin.ACM_SPS_Zuordnung add foreign key (DeviceNr) references quadalin.Devices on delete cascade;
-- A line stays while devices name it (Delete_Line expects -198, as Delete_Zeitzone does); devices
-- on no line carry LineNr 0, which has no line row, so a trigger stands for the foreign key.
create function quadalin.lines_in_use() returns trigger language plpgsql as $$
begin
  if exists (select 1 from quadalin.Devices where LineNr = old.LineNr) then
    raise foreign_key_violation using message = format('Key (linenr)=(%s) is still referenced from table "devices".', old.LineNr);
  end if;
  return old;
end $$;
create trigger lines_in_use before delete on quadalin.Lines for each row execute function quadalin.lines_in_use();

-- Unique indexes behind the -196 (index not unique) that the inserts expect and turn into "found":
-- a transponder (type, serial) and a device (type, serial) are stored once (STAMM1.8, DEVICE1.8);
-- a PLC configuration and a holiday calendar by name (SPS1.5, ftagkalenderF); a holiday once per
-- calendar and date; an operator name once (userF); an event info once per person, card, text and
-- client (HISTORY); an event once per UniqueCheck (HISTORY1, 002 HISTORY).
create unique index stamms_transponder on quadalin.Stamms (TransponderTyp, TransponderSNr);
create unique index devices_serial on quadalin.Devices (DeviceTyp, DeviceSerienNr);
create unique index sps_config_name on quadalin.SPS_Config (Beschreibung);
create unique index sps_config_oem_name on quadalin.SPS_Config_OEM (Beschreibung);
create unique index sps_config_acm_name on quadalin.SPS_Config_ACM (Beschreibung);
create unique index ftagkalender_name on quadalin.FTagKalender (Beschreibung);
create unique index feiertage_day on quadalin.Feiertage (FTagKalenderNr, Datum);
create unique index users_name on quadalin.Users (user_name);
create unique index ereignis_infos_text on quadalin.Ereignis_Infos (StammNr, KartenNr, EreignisInfo, MandantNr);
create unique index ereignisse_uniquecheck on quadalin.Ereignisse (UniqueCheck);
