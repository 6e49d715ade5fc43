CREATE TABLE hcsjinryolist (
  hjl_hlauto BIGINT NOT NULL,
  hjl_medno INT NOT NULL,
  hjl_insorgmrk VARCHAR(20) DEFAULT '',
  hjl_acpno VARCHAR(20) DEFAULT '',
  hjl_orderdate VARCHAR(8) DEFAULT '',
  hjl_itmcd VARCHAR(20) DEFAULT '',
  hjl_sitmcd VARCHAR(20) DEFAULT '',
  hjl_addcls VARCHAR(2) DEFAULT '',
  hjl_medccd VARCHAR(20) DEFAULT '',
  hjl_medcname VARCHAR(100) DEFAULT '',
  hjl_ddmqtyfreq DOUBLE NOT NULL DEFAULT 0,
  hjl_ddexecfreq DOUBLE NOT NULL DEFAULT 0,
  hjl_mdcnexecfreq INT NOT NULL DEFAULT 0,
  hjl_medcprc DOUBLE NOT NULL DEFAULT 0,
  hjl_ssmbdtl VARCHAR(100) DEFAULT '',
  PRIMARY KEY (hjl_hlauto, hjl_medno)
)
