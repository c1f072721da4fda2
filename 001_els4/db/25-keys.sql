-- References the code relies on: a right needs its time zone (STAMM1.7 inserts a placeholder zone
-- first, Delete_Zeitzone expects -198 while rights refer to it); an event info's device row needs
-- the event info and the device (002 HISTORY ignores -194).
alter table quadalin.Device_Rechte add foreign key (ZeitzonenNr) references quadalin.Zeitzonen;
alter table quadalin.Ereignis_Info_Devices add foreign key (EreignisInfoNr) references quadalin.Ereignis_Infos;
alter table quadalin.Ereignis_Info_Devices add foreign key (DeviceNr) references quadalin.Devices;
