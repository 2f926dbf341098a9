-- Schema of the SQL Server stand-in: the tables and columns that FenleLix's SQL names.
CREATE TABLE MENUPOP (MnLivello TEXT, MnLiv1 TEXT, MnLiv2 TEXT, MnLiv3 TEXT, MnDescr TEXT, MnProgr TEXT, MnParam TEXT, MnCaption TEXT, MnNomtabella TEXT, MnLungcodice INTEGER, MnLungdescr INTEGER, MnCodstringa TEXT, MnSw TEXT, MnChlocdit TEXT);
CREATE TABLE REGEDIT (re_pc TEXT, re_user TEXT, re_software TEXT, re_profil TEXT, re_detail TEXT, re_nomprop TEXT, re_valprop TEXT);
CREATE TABLE AZIENDE (AzCodaz TEXT, AzDescr TEXT, az_adoprovider TEXT);
CREATE TABLE REGDIR (rd_liv1 TEXT, rd_liv2 TEXT, rd_liv3 TEXT, rd_diput TEXT, rd_diptdoc TEXT, rd_dipaz TEXT);
CREATE TABLE REGPROP (rp_liv1 TEXT, rp_liv2 TEXT, rp_liv3 TEXT, rp_idut TEXT, rp_idaz TEXT, rp_idtdoc TEXT, rp_nomprop TEXT, rp_valprop TEXT);
CREATE TABLE sys.databases (name TEXT, is_auto_close_on INTEGER, is_auto_shrink_on INTEGER);
