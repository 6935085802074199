CREATE TABLE registration (reg_id TEXT PRIMARY KEY, status INTEGER, update_by TEXT);
CREATE TABLE patient (pat_id TEXT PRIMARY KEY, pack_left INTEGER);
CREATE TABLE consultation (consult_id TEXT PRIMARY KEY, reg_id TEXT, void_by TEXT, void_reason TEXT);
CREATE TABLE payment (pay_id TEXT PRIMARY KEY, reg_id TEXT, void_by_tc TEXT, void_by_sc TEXT, void_by_en TEXT, void_reason TEXT);
CREATE TABLE payment_detail (pay_dtl_id TEXT PRIMARY KEY, pay_id TEXT, voided INTEGER DEFAULT 0);
CREATE TABLE voucher (voucher_id TEXT PRIMARY KEY, reg_id TEXT, voided INTEGER DEFAULT 0);
CREATE TABLE dispense (dispense_id INTEGER PRIMARY KEY, dispense_no TEXT, reg_id TEXT, void_by_tc TEXT, void_by_sc TEXT, void_by_en TEXT, void_reason TEXT);
CREATE TABLE item (eng_name TEXT PRIMARY KEY, stock INTEGER);
