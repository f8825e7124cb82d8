-- Tables used by the statements of DLL_SQL.clsSQL. Patient names are stored as TO_BASE64(AES_ENCRYPT(name, key)).
CREATE TABLE IF NOT EXISTS patient (
  pat_id VARCHAR(20) PRIMARY KEY,
  pat_chi_name VARCHAR(255),
  pat_eng_name VARCHAR(255),
  pat_sex CHAR(1),
  pat_consult_count INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS registration (
  reg_id VARCHAR(20) PRIMARY KEY,
  pat_id VARCHAR(20) NOT NULL,
  reg_date DATE NOT NULL,
  reg_arrive_time DATETIME,
  reg_status INT NOT NULL DEFAULT 1,
  reg_status_by VARCHAR(50),
  reg_consult_order INT NOT NULL DEFAULT 0,
  reg_staff_no VARCHAR(20),
  reg_cmp_code VARCHAR(20),
  reg_cmp_name_tc VARCHAR(50),
  reg_cmp_name_sc VARCHAR(50),
  reg_cmp_name_en VARCHAR(50)
);
CREATE TABLE IF NOT EXISTS reg_status (
  regStatus_id INT PRIMARY KEY,
  regStatus_name VARCHAR(20) NOT NULL
);
CREATE TABLE IF NOT EXISTS reg_temp_status (
  temp_id INT AUTO_INCREMENT PRIMARY KEY,
  reg_id VARCHAR(20) NOT NULL,
  regStatus_id INT NOT NULL
);
CREATE TABLE IF NOT EXISTS report (
  rpt_id INT PRIMARY KEY,
  rpt_name VARCHAR(100) NOT NULL
);
INSERT IGNORE INTO reg_status VALUES (0, '取消'), (1, '候診'), (2, '診症中'), (3, '已診症');
