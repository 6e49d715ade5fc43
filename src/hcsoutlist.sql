CREATE TABLE hcsoutlist (
  hol_hlauto BIGINT NOT NULL,
  hol_docno VARCHAR(20) DEFAULT '',
  hol_medno INT NOT NULL,
  hol_insorgmrk VARCHAR(20) DEFAULT '',
  hol_acpno VARCHAR(20) DEFAULT '',
  hol_orderdate VARCHAR(8) DEFAULT '',
  hol_medccd VARCHAR(20) DEFAULT '',
  hol_medcname VARCHAR(100) DEFAULT '',
  hol_ddmqtyfreq DOUBLE NOT NULL DEFAULT 0,
  hol_ddexecfreq DOUBLE NOT NULL DEFAULT 0,
  hol_mdcnexecfreq INT NOT NULL DEFAULT 0,
  hol_medcprc DOUBLE NOT NULL DEFAULT 0,
  PRIMARY KEY (hol_hlauto, hol_medno)
)
