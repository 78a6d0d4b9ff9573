-- Tables and columns of the document registry that the web client reads (T-SQL).
-- Text dates (columns ending in 0) hold dd.mm.yyyy text.
CREATE TABLE login9 (text nvarchar(255) NULL, parent nvarchar(255) NULL, viv bit NULL, usv decimal(18,0) NULL, [key] nvarchar(255) NULL);
CREATE TABLE login10 (usv decimal(18,0) NULL, text nvarchar(255) NULL, kl bit NULL);
CREATE TABLE rekv (nn decimal(18,0) NULL, naim nvarchar(255) NULL, pre1 nvarchar(255) NULL, pre2 nvarchar(255) NULL, pre3 nvarchar(255) NULL, pos1 nvarchar(255) NULL, pos2 nvarchar(255) NULL, pos3 nvarchar(255) NULL);
CREATE TABLE nast (fstream bit NULL);
CREATE TABLE vx (nom decimal(18,0) NULL, org decimal(18,0) NULL, nmestonah nvarchar(255) NULL, datt0 nvarchar(255) NULL, nosit nvarchar(255) NULL, tip nvarchar(255) NULL,
    otpr nvarchar(255) NULL, Nish nvarchar(255) NULL, Datish0 nvarchar(255) NULL, Pol nvarchar(255) NULL, Dop5 nvarchar(255) NULL, tema nvarchar(max) NULL, Dop6 nvarchar(255) NULL,
    dapo0 nvarchar(255) NULL, Dresol0 nvarchar(255) NULL, Dop4 nvarchar(255) NULL, Nashin nvarchar(255) NULL, Nashdat0 nvarchar(255) NULL, dkk0 nvarchar(255) NULL, ktr bit NULL,
    period decimal(18,0) NULL, Dsnk0 nvarchar(255) NULL, Otmet nvarchar(max) NULL, Mestonah nvarchar(255) NULL, Dop1 nvarchar(255) NULL, Dop2 nvarchar(255) NULL,
    Dop3 nvarchar(255) NULL, foto2 nvarchar(255) NULL, pop1 nvarchar(255) NULL, pop2 nvarchar(255) NULL, pop3 nvarchar(255) NULL, pop4 nvarchar(255) NULL, pop5 nvarchar(255) NULL);
CREATE TABLE [is] (nomis decimal(18,0) NULL, org decimal(18,0) NULL, nmestonah nvarchar(255) NULL, datt0 nvarchar(255) NULL, vxnom nvarchar(255) NULL, dvxo0 nvarchar(255) NULL,
    nosit nvarchar(255) NULL, tip nvarchar(255) NULL, pol nvarchar(255) NULL, nvxpol nvarchar(255) NULL, dpol0 nvarchar(255) NULL, otprav nvarchar(255) NULL, ispol nvarchar(255) NULL,
    namdok nvarchar(255) NULL, tema nvarchar(max) NULL, Mestonah nvarchar(255) NULL, dsk0 nvarchar(255) NULL, kon bit NULL, period decimal(18,0) NULL, datisp0 nvarchar(255) NULL,
    Dop1 nvarchar(255) NULL, Dop2 nvarchar(255) NULL, Dop3 nvarchar(255) NULL, foto2 nvarchar(255) NULL, doppol1 nvarchar(255) NULL, doppol2 nvarchar(255) NULL,
    doppol3 nvarchar(255) NULL, doppol4 nvarchar(255) NULL, pop1 nvarchar(255) NULL, pop2 nvarchar(255) NULL, pop3 nvarchar(255) NULL, pop4 nvarchar(255) NULL, pop5 nvarchar(255) NULL);
CREATE TABLE vnu (nomis decimal(18,0) NULL, org decimal(18,0) NULL, nmestonah nvarchar(255) NULL, datt0 nvarchar(255) NULL, vxnom nvarchar(255) NULL, tip nvarchar(255) NULL,
    pol nvarchar(255) NULL, otprav nvarchar(255) NULL, ispol nvarchar(255) NULL, dapo0 nvarchar(255) NULL, nosit nvarchar(255) NULL, tema nvarchar(max) NULL,
    Mestonah nvarchar(255) NULL, dsk0 nvarchar(255) NULL, kon bit NULL, period decimal(18,0) NULL, datisp0 nvarchar(255) NULL, Dop1 nvarchar(255) NULL, Dop2 nvarchar(255) NULL,
    Dop3 nvarchar(255) NULL, foto2 nvarchar(255) NULL, poluch nvarchar(255) NULL, pop1 nvarchar(255) NULL, pop2 nvarchar(255) NULL, pop3 nvarchar(255) NULL, pop4 nvarchar(255) NULL,
    pop5 nvarchar(255) NULL);
-- Scans of a document (nnreg is its number), attachments (nomm) and other files.
CREATE TABLE fotvx (dopn decimal(18,0) NULL, nnreg decimal(18,0) NULL, put nvarchar(255) NULL, foto0 varbinary(max) NULL);
CREATE TABLE fotis (dopn decimal(18,0) NULL, nnreg decimal(18,0) NULL, put nvarchar(255) NULL, foto0 varbinary(max) NULL);
CREATE TABLE fotvnu (dopn decimal(18,0) NULL, nnreg decimal(18,0) NULL, put nvarchar(255) NULL, foto0 varbinary(max) NULL);
CREATE TABLE vxpril (nono decimal(18,0) NULL, nomm decimal(18,0) NULL, pdf nvarchar(255) NULL, foto0 varbinary(max) NULL);
CREATE TABLE vnpril (nono decimal(18,0) NULL, nomm decimal(18,0) NULL, pdf nvarchar(255) NULL, foto0 varbinary(max) NULL);
CREATE TABLE avxof (dopn decimal(18,0) NULL, nnreg decimal(18,0) NULL, foto1 nvarchar(255) NULL, foto0 varbinary(max) NULL);
CREATE TABLE aisof (dopn decimal(18,0) NULL, nnreg decimal(18,0) NULL, foto1 nvarchar(255) NULL, foto0 varbinary(max) NULL);
CREATE TABLE avnof (dopn decimal(18,0) NULL, nnreg decimal(18,0) NULL, foto1 nvarchar(255) NULL, foto0 varbinary(max) NULL);
-- Files kept as FILESTREAM (nast.fstream = 1), found by name.
CREATE TABLE phvx (file_stream varbinary(max) NULL, name nvarchar(255) NULL);
CREATE TABLE phis (file_stream varbinary(max) NULL, name nvarchar(255) NULL);
CREATE TABLE phvn (file_stream varbinary(max) NULL, name nvarchar(255) NULL);
CREATE TABLE prfile2 (file_stream varbinary(max) NULL, name nvarchar(255) NULL);
CREATE TABLE prfile0 (file_stream varbinary(max) NULL, name nvarchar(255) NULL);
CREATE TABLE prfile1 (file_stream varbinary(max) NULL, name nvarchar(255) NULL);
CREATE TABLE phvxpril (file_stream varbinary(max) NULL, name nvarchar(255) NULL);
CREATE TABLE phvnpril (file_stream varbinary(max) NULL, name nvarchar(255) NULL);
CREATE TABLE phavxof (file_stream varbinary(max) NULL, name nvarchar(255) NULL);
CREATE TABLE phaisof (file_stream varbinary(max) NULL, name nvarchar(255) NULL);
CREATE TABLE phavnof (file_stream varbinary(max) NULL, name nvarchar(255) NULL);
-- The arbitrary file (foto2) of a document when fstream = 0.
CREATE TABLE filevx (nom decimal(18,0) NULL, foto0 varbinary(max) NULL);
CREATE TABLE fileis (nomis decimal(18,0) NULL, foto0 varbinary(max) NULL);
CREATE TABLE filevnu (nomis decimal(18,0) NULL, foto0 varbinary(max) NULL);
