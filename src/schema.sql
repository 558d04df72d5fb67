-- Tables and columns that the library reads and writes, in their plainest form.
-- Booleans are tinyint(1), amounts decimal, dates date.

create table parametri (
  id int auto_increment primary key,
  Ragionesoc varchar(100), partitaiva varchar(20),
  PDaFTPIndirizzo varchar(100), PDaFTPNomeUtente varchar(100), PDaFTPPassword varchar(100),
  XmlDaP7mOpenSSL tinyint(1) default 0, TRATTAMENTOIVAADEBITO tinyint(1) default 0,
  daordinarefornitoreunico tinyint(1) default 0, codiceivadefault int,
  Nonaggiornareanagraficadaimportarticoliexcel tinyint(1) default 0
);

create table parametriperpc (
  id int auto_increment primary key,
  identificativopc int,
  seriale tinyint(1) default 0, ethernet tinyint(1) default 0, ecoecr tinyint(1) default 0,
  xonxoff tinyint(1) default 0, Custom tinyint(1) default 0, Unicaconnessioneecr tinyint(1) default 0,
  CommXonXoffPorta varchar(50), `CommXonXoffVelocità` varchar(50),
  ipaddressecr varchar(50), portaecr int
);

create table valoridefault (
  id int auto_increment primary key,
  codice varchar(100), descrizione text, identificativopc int
);

create table larghezzacolonne (
  id int auto_increment primary key,
  codice int, descrizione varchar(255)
);

create table clienti (
  codice int auto_increment primary key,
  tipo varchar(10), ragione varchar(100), indirizzo varchar(100), Citta varchar(50), ModPag int
);

create table magazz (
  id int auto_increment primary key,
  codice varchar(50), descrizione varchar(200), codfornitore int, um1 varchar(10),
  costo decimal(19,4), prezzo1 decimal(19,4), codicebarre varchar(20),
  Scortamassima decimal(19,4), esistenza1 decimal(19,4), esistenza2 decimal(19,4), esistenza3 decimal(19,4),
  Datagiacenzainiziale date, costomedioiniziale decimal(19,4),
  giacenzainiziale1 decimal(19,4), giacenzainiziale2 decimal(19,4), giacenzainiziale3 decimal(19,4),
  documentofile varchar(200)
);

create table magazztaglie (
  id int auto_increment primary key,
  idarticolo int, taglia varchar(20), riga int
);

create table composti (
  id int auto_increment primary key,
  idarticolo int
);

create table storico (
  idnum int auto_increment primary key,
  idarticolo int, codice varchar(50), descrizione varchar(200),
  tipomov int, segno int, data date, codclifor int, TIPOVENDITA tinyint(1) default 0,
  IdNumberFattura int, tipodocumento varchar(50), DataDoc date, numerodoc varchar(20),
  quantita decimal(19,4), quantita2 decimal(19,4), prezzou decimal(19,4), costou decimal(19,4),
  Note varchar(200), NumeroSeriale varchar(50), lotto varchar(50), operatore varchar(50), magazzino varchar(50),
  flagelencooperazionivenditaincassato tinyint(1) default 0
);

create table causalimovimenti (
  id int auto_increment primary key,
  descrizione varchar(100), tipomovimento char(1)
);

create table categoria (
  id int auto_increment primary key,
  codice int, descrizione varchar(100), master varchar(100)
);

create table tab_iva (
  id int auto_increment primary key,
  codice int, descrizione varchar(100), Aliquota decimal(5,2)
);

create table pagamento (
  id int auto_increment primary key,
  codice int, descrizione varchar(100),
  Nrate int, Scadenzagg int, decorrenza int, frequenza int, TipoScadenza1 int
);

create table fatturedati (
  idnumber int auto_increment primary key,
  nfattura_completo varchar(20), datadoc date, fatturato tinyint(1) default 0, NettoDaPagare decimal(19,4)
);

create table fatturearticoli (
  idnum int auto_increment primary key,
  numrecdati int, codice varchar(50), Descrizione varchar(200), UM varchar(10),
  `Quantità` decimal(19,4), `Quantità2` decimal(19,4), prezzo_unitario decimal(19,4),
  sconto1 decimal(9,4), sconto2 decimal(9,4), sconto3 decimal(9,4), sconto4 decimal(9,4),
  ScontoValore decimal(19,4), aliquota int
);

create table vendite (
  idpos int auto_increment primary key,
  tipooperazione int, cassan int, sottocassan int,
  codice varchar(50), Descrizione varchar(200), UM varchar(10), `Quantità` decimal(19,4),
  prezzo_unitario decimal(19,4), sconto1 decimal(9,4), sconto2 decimal(9,4), aliquota int
);

create table ordini (
  id int auto_increment primary key,
  tipo int, Numero int, Data date, Codcli int, CondPagamento int, DatiCliFor varchar(100), Anno int
);

create table ordinidett (
  idpos int auto_increment primary key,
  IdOrdine int, idarticolo int, Codice varchar(50), Descrizione varchar(200), um varchar(10),
  `Quantità` decimal(19,4), prezzo_unitario decimal(19,4),
  Sconto1 decimal(9,4), Sconto2 decimal(9,4), Sconto3 decimal(9,4), Sconto4 decimal(9,4),
  Aliquota int, Ricevuto tinyint(1) default 0
);

create table etichettetemp1 (
  id int auto_increment primary key,
  codice varchar(50), riga0 varchar(100), riga1 varchar(100), riga2 varchar(100), riga3 varchar(100), riga4 varchar(100),
  prezzo varchar(20)
);

create table protocollo (
  id int auto_increment primary key,
  idoggetto int, idavvocato int, data date, progressivo int, entrata tinyint(1) default 0,
  nomefile varchar(200), email varchar(100), EmailInviata tinyint(1) default 0
);

create table protocollooggetti (
  id int auto_increment primary key,
  oggetto varchar(200)
);

create table avvocati (
  id int auto_increment primary key,
  titolo varchar(20), nominativo varchar(100)
);

create table avvocatiindirizzi (
  id int auto_increment primary key,
  idavvocato int, tipo varchar(10), indirizzo varchar(100)
);

create table contpiano (
  id int auto_increment primary key,
  codice varchar(10), descrizione varchar(100)
);

create table contcausali (
  id int auto_increment primary key,
  descrizione varchar(100)
);

create table contregistrazioni (
  id int auto_increment primary key,
  dataregistrazione date, idcausale int, datadocumento date, numerodocumento varchar(20),
  Note varchar(200), NomeUtente varchar(50), idprovenienza int, colore varchar(20)
);

create table contregistrazionidett (
  id int auto_increment primary key,
  idregistrazione int, codice varchar(10), sottoconto int,
  ImportoDare decimal(19,4), ImportoAvere decimal(19,4)
);
