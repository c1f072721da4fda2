-- Rights. sa_dba: DBA authority (may pass table rights on, as USER1.vb does per access area);
-- sa_connect: every operator; elsline/domtronic: the service users of 002 and 001.
grant usage on schema quadalin, domtronic, sys to sa_connect, elsline, domtronic;
grant select on all tables in schema quadalin, domtronic, sys to sa_connect;
grant all on all tables in schema quadalin, domtronic to sa_dba with grant option;
grant all on all tables in schema quadalin, domtronic to elsline, domtronic;
grant select on all tables in schema sys to sa_dba, elsline, domtronic;
grant usage, select, update on all sequences in schema quadalin to sa_connect, sa_dba, elsline, domtronic;
