-- Sample rows of the SQL Server stand-in, for the README's start and the tests.
INSERT INTO MENUPOP VALUES ('1','99','00','00','Vecchio aiuto','SUBM99900',' ',' ',' ',0,5,'S','Business','N');
INSERT INTO MENUPOP VALUES ('2','99','01','00','Vecchia voce','AiutoNET','VECCHIO',' ',' ',0,5,'S','Business','N');
INSERT INTO MENUPOP VALUES ('1','01','00','00','Archivi','SUBM01000',' ',' ',' ',0,5,'S','Business','N');
INSERT INTO MENUPOP VALUES ('2','01','01','00','Clienti','BNANCLIE',' ',' ',' ',0,5,'S','Business','N');
INSERT INTO REGEDIT VALUES ('PC01','*','Business','AZ1','Generale','Lingua','IT');
INSERT INTO REGEDIT VALUES ('PC01','*','Business','AZ1','ActKey','NomeRiv','Vecchio rivenditore');
INSERT INTO REGEDIT VALUES ('PC02   ','*','Business','AZ1','Generale','Lingua','IT');
INSERT INTO AZIENDE VALUES ('DITTA1','Ditta Uno S.r.l.','SQLOLEDB');
INSERT INTO AZIENDE VALUES ('DITTA2','Ditta Due S.p.A.','SQLOLEDB');
INSERT INTO AZIENDE VALUES ('DITTA3','Ditta Tre S.n.c.','MSOLEDBSQL');
INSERT INTO sys.databases VALUES ('GESTIONALE',1,1);
INSERT INTO sys.databases VALUES ('DITTA1',1,1);
INSERT INTO sys.databases VALUES ('DITTA2',1,1);
INSERT INTO sys.databases VALUES ('DITTA3',1,1);
INSERT INTO REGDIR VALUES ('BSVEBOLL','OPZIONI','.','N','N','N');
INSERT INTO REGDIR VALUES ('BSORGSOR','OPZIONI','.','N','N','N');
INSERT INTO REGPROP VALUES ('BSVEBOLL','OPZIONI','.','','','','StampaDiretta','0');
INSERT INTO REGPROP VALUES ('BSORGSOR','OPZIONI','.','','','','Anteprima','1');
