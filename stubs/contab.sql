-- Schema of the accounting tables that CL_Dados reads (no data).
CREATE TABLE IF NOT EXISTS lnMov (
  NReg int NOT NULL,
  NLin int NOT NULL,
  Data datetime NOT NULL,
  PRIMARY KEY (NReg, NLin)
);
CREATE TABLE IF NOT EXISTS CCMov (
  Nreg int NOT NULL,
  Nlin int NOT NULL,
  CCeCu1 nvarchar(20) NOT NULL,
  CConta nvarchar(20) NOT NULL,
  D_C char(1) NOT NULL,
  ValM decimal(19,4) NOT NULL
);
CREATE TABLE IF NOT EXISTS Conta (
  CConta nvarchar(20) NOT NULL PRIMARY KEY,
  Descr nvarchar(80) NOT NULL
);
CREATE TABLE IF NOT EXISTS CenCu (
  CCeCu nvarchar(20) NOT NULL PRIMARY KEY,
  Descr nvarchar(80) NOT NULL
);
