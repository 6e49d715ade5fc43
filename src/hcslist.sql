CREATE TABLE hcslist (
  hl_auto BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  hl_jrauto BIGINT NOT NULL DEFAULT 0,
  hl_saup VARCHAR(2) DEFAULT '',
  hl_insorgmrk VARCHAR(20) DEFAULT '',
  hl_acpno VARCHAR(20) DEFAULT '',
  hl_ptssno VARCHAR(20) DEFAULT '',
  hl_ptname VARCHAR(40) DEFAULT '',
  hl_inscatcls VARCHAR(1) DEFAULT '',
  hl_rdscls VARCHAR(1) DEFAULT '',
  hl_deptcd VARCHAR(4) DEFAULT '',
  hl_medcls VARCHAR(2) DEFAULT '',
  hl_discd VARCHAR(10) DEFAULT '',
  hl_medfromdate VARCHAR(8) DEFAULT '',
  hl_medtime VARCHAR(6) DEFAULT '',
  hl_medtotaldate VARCHAR(8) DEFAULT '',
  hl_medtotaldays INT NOT NULL DEFAULT 0,
  hl_dc VARCHAR(1) DEFAULT ''
)
