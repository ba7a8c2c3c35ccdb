-- Stand-in for the host's database (PostgreSQL 15): the tables and columns the format package's SQL
-- uses, the id sequences the Connection stand-in hands out, and what PostgreSQL needs to take the
-- given SQL unchanged (a "+" operator on text). The host database's own authorisation function,
-- which one facility query calls, is not served here.
-- Square-bracket identifiers are translated by the Connection stand-in.
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);


CREATE SEQUENCE id_seq; CREATE SEQUENCE sample_seq; CREATE SEQUENCE facility_seq; CREATE SEQUENCE logger_series_seq;
CREATE SEQUENCE file_seq; CREATE SEQUENCE coc_seq; CREATE SEQUENCE coc_mag_seq; CREATE SEQUENCE coc_mag_member_seq;

CREATE TABLE st_config (config_section text, config_key text, object_type text, object_value text, string_value text);
CREATE TABLE st_group_type (group_type text);
CREATE TABLE dt_facility (facility_id int PRIMARY KEY DEFAULT nextval('facility_seq'), facility_code text, facility_name text,
  prp_agency text, data_provider text, facility_type text, program_code text, address_1 text, address_2 text, city text,
  county text, state text, country text, postal_code text, coord_type_code text, phone_number text, alt_phone_number text,
  fax_number text, email_address text, remark text, client text, identifier text, sys_region_code text,
  project_manager text, coord_unit text, elev_unit text);
CREATE TABLE dt_location (facility_id int, sys_loc_code text, loc_name text, loc_type text, loc_desc text,
  total_depth numeric, depth_to_bottom_of_screen numeric, surf_elev numeric);
CREATE VIEW vw_location AS SELECT * FROM dt_location;
CREATE TABLE dt_well (facility_id int, sys_loc_code text, top_casing_elev numeric);
CREATE TABLE dt_lithology (facility_id int, sys_loc_code text, start_depth numeric, end_depth numeric, material_type text);
CREATE TABLE dt_task (facility_id int, task_code text, task_desc text, start_date timestamp, parent_task_code text, contact text);
CREATE TABLE dt_sample (facility_id int, sample_id int DEFAULT nextval('sample_seq'), sys_sample_code text,
  sample_type_code text, sys_loc_code text, sample_date timestamp, task_code text);
CREATE TABLE dt_planned_sample (facility_id int, sample_id int DEFAULT nextval('sample_seq'), sys_sample_code text,
  parent_sample_code text, sample_name text, matrix_code text, sample_type_code text, sample_source text,
  sample_date timestamp, sys_loc_code text, sampler text, sampling_company_code text, task_code text);
CREATE TABLE dt_planned_test (facility_id int, sample_id int, contract_method_id int, mth_anl_group_code text);
CREATE TABLE dt_sample_plan_contract_method (contract_method_id int, analytic_method text, preservative text, contractor_code text);
CREATE TABLE rt_analyte (cas_rn text, chemical_name text);
CREATE TABLE rt_mth_anl_group (method_analyte_group_code text, group_type text, remark text);
CREATE TABLE rt_mth_anl_group_member (method_analyte_group_code text, cas_rn text, remark text);
CREATE TABLE dt_chain_of_custody (facility_id int, chain_of_custody_id int DEFAULT nextval('coc_seq'), chain_of_custody text);
CREATE TABLE dt_chain_of_custody_mag (facility_id int, chain_of_custody_mag_id int DEFAULT nextval('coc_mag_seq'),
  chain_of_custody_id int, sample_id int, method_analyte_group_code text, spm_contract_mag_id int);
CREATE TABLE dt_chain_of_custody_mag_member (facility_id int, chain_of_custody_id int, chain_of_custody_mag_id int,
  cas_rn text, analytic_method text, total_or_dissolved text, spm_contract_method_id int,
  chain_of_custody_mag_member_id int DEFAULT nextval('coc_mag_member_seq'));
CREATE TABLE dt_chain_of_custody_mag_cont (facility_id int, chain_of_custody_mag_id int, container_code text,
  max_turnaround_days text, filtered text, preservative text, chain_of_custody_mag_cont_id int DEFAULT nextval('id_seq'));
CREATE TABLE dt_equipment (facility_id int, equipment_code text, equipment_type text, catalog_number text);
CREATE TABLE dt_action_level (facility_id int, action_level_code text, action_level_type text, action_level_desc text);
CREATE TABLE dt_action_level_parameter (action_level_code text, param_code text, action_level numeric,
  warning_level numeric, action_level_min numeric, action_level_note text);
CREATE TABLE dt_logger (facility_id int, logger_id int DEFAULT nextval('id_seq'), logger_code text, sys_loc_code text);
-- logger_id is text here: the package's SQL compares it with a string parameter.
CREATE TABLE dt_logger_series (logger_series_id int DEFAULT nextval('logger_series_seq'), logger_id text,
  series_name text, depth numeric, sys_loc_code text, custom_field_1 text, custom_field_2 text, custom_field_3 text,
  custom_field_4 text, custom_field_5 text);
CREATE TABLE dt_logger_datum (logger_series_id int, datum_utc_dt timestamp, datum_value numeric);
CREATE TABLE dt_measure_datum (facility_id int, sys_loc_code text, start_date timestamp, datum_value numeric);
CREATE TABLE dt_file (facility_id int, file_id int DEFAULT nextval('file_seq'), file_name text);
CREATE TABLE dt_note (note_id int DEFAULT nextval('id_seq'), note_title text, created_date timestamp);
CREATE TABLE rt_company (company_code text);
CREATE TABLE rt_group (facility_id int, group_code text, group_type text, group_desc text);
CREATE TABLE rt_group_member (facility_id int, group_code text, member_code text, member_type text, report_order int, remark text);
CREATE TABLE rt_remap_detail (remap_code text, external_field text, external_value text, internal_value text);
