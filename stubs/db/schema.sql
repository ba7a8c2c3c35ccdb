-- Stand-in for the host's database (PostgreSQL 15): the tables and columns the format package's SQL
-- uses, the id sequences the Connection stand-in hands out, and what PostgreSQL needs to take the
-- given SQL unchanged (a "+" operator on text). The host database's authorisation function, which one
-- facility query calls, and its rights table are made by start.sh.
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
  total_depth numeric, depth_to_bottom_of_screen numeric, surf_elev numeric, start_date timestamp, parent_loc_code text, inspector text,
  PRIMARY KEY (facility_id, sys_loc_code));
CREATE VIEW vw_location AS SELECT * FROM dt_location;
-- A well is one of the facility's locations (its rows go with the location's).
CREATE TABLE dt_well (facility_id int, sys_loc_code text, top_casing_elev numeric, PRIMARY KEY (facility_id, sys_loc_code),
  FOREIGN KEY (facility_id, sys_loc_code) REFERENCES dt_location ON DELETE CASCADE);
CREATE TABLE dt_lithology (facility_id int, sys_loc_code text, start_depth numeric, end_depth numeric, material_type text);
CREATE TABLE dt_task (facility_id int, task_code text, task_desc text, start_date timestamp, parent_task_code text, contact text);
CREATE TABLE dt_sample (facility_id int, sample_id int PRIMARY KEY DEFAULT nextval('sample_seq'), sys_sample_code text,
  sample_type_code text, sys_loc_code text, sample_date timestamp, task_code text);
CREATE TABLE dt_planned_sample (facility_id int, sample_id int DEFAULT nextval('sample_seq'), sys_sample_code text,
  parent_sample_code text, sample_name text, matrix_code text, sample_type_code text, sample_source text,
  sample_date timestamp, sys_loc_code text, sampler text, sampling_company_code text, task_code text);
CREATE TABLE dt_planned_test (facility_id int, sample_id int, contract_method_id int, mth_anl_group_code text);
CREATE TABLE dt_sample_plan_contract_method (contract_method_id int, analytic_method text, preservative text, contractor_code text);
CREATE TABLE rt_analyte (cas_rn text, chemical_name text);
CREATE TABLE rt_analyte_detail (cas_rn text, analyte_type text, chemical_name text, remark text, status_flag text);
CREATE TABLE rt_mth_anl_group (method_analyte_group_code text, group_type text, remark text);
CREATE TABLE rt_mth_anl_group_member (method_analyte_group_code text, cas_rn text, remark text);
CREATE TABLE dt_chain_of_custody (facility_id int, chain_of_custody_id int PRIMARY KEY DEFAULT nextval('coc_seq'), chain_of_custody text);
CREATE TABLE dt_chain_of_custody_mag (facility_id int, chain_of_custody_mag_id int PRIMARY KEY DEFAULT nextval('coc_mag_seq'),
  chain_of_custody_id int, sample_id int, method_analyte_group_code text, spm_contract_mag_id int);
CREATE TABLE dt_chain_of_custody_mag_member (facility_id int, chain_of_custody_id int, chain_of_custody_mag_id int,
  cas_rn text, analytic_method text, total_or_dissolved text, spm_contract_method_id int,
  chain_of_custody_mag_member_id int PRIMARY KEY DEFAULT nextval('coc_mag_member_seq'));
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

-- Targets of the format's map (003_Forms/format/EDGE-map.xml) that the tables above lack.
ALTER TABLE dt_logger_datum ADD COLUMN solinst_elevation_series_name text, ADD COLUMN solinst_elevation_series_id text, ADD COLUMN solinst_elevation_value text, ADD COLUMN live_depth_value text, ADD COLUMN live_depth_unit text, ADD COLUMN live_field1_depth_unit text, ADD COLUMN live_field2_depth_unit text, ADD COLUMN live_field3_depth_unit text, ADD COLUMN live_field4_depth_unit text, ADD COLUMN live_field5_depth_unit text, ADD COLUMN live_field6_depth_unit text, ADD COLUMN live_field7_depth_unit text, ADD COLUMN live_field8_depth_unit text, ADD COLUMN live_field9_depth_unit text, ADD COLUMN live_field10_depth_unit text, ADD COLUMN live_field11_depth_unit text, ADD COLUMN live_field12_depth_unit text, ADD COLUMN live_field13_depth_unit text, ADD COLUMN live_field14_depth_unit text, ADD COLUMN live_field15_depth_unit text, ADD COLUMN live_field16_depth_unit text, ADD COLUMN live_field17_depth_unit text, ADD COLUMN live_field18_depth_unit text, ADD COLUMN live_field19_depth_unit text, ADD COLUMN live_field20_depth_unit text, ADD COLUMN live_field21_depth_unit text, ADD COLUMN live_field22_depth_unit text, ADD COLUMN live_field23_depth_unit text, ADD COLUMN live_field24_depth_unit text, ADD COLUMN live_field25_depth_unit text, ADD COLUMN live_field26_depth_unit text, ADD COLUMN live_field27_depth_unit text, ADD COLUMN live_field28_depth_unit text, ADD COLUMN live_field29_depth_unit text, ADD COLUMN live_field30_depth_unit text, ADD COLUMN live_field_gwelevation text, ADD COLUMN live_logger_data_start_time text, ADD COLUMN live_logger_data_duration text, ADD COLUMN battery_voltage_series_id text, ADD COLUMN internal_temperature_series_id text, ADD COLUMN transducer_aseries_id text, ADD COLUMN transducer_atemp_series_id text, ADD COLUMN transducer_apressure_series_id text, ADD COLUMN transducer_awater_depth_series_id text, ADD COLUMN transducer_awater_elev_series_id text, ADD COLUMN transducer_bseries_id text, ADD COLUMN transducer_btemp_series_id text, ADD COLUMN transducer_bpressure_series_id text, ADD COLUMN transducer_bwater_depth_series_id text, ADD COLUMN transducer_bwater_elev_series_id text, ADD COLUMN transducer_cseries_id text, ADD COLUMN transducer_ctemp_series_id text, ADD COLUMN transducer_cpressure_series_id text, ADD COLUMN transducer_cwater_depth_series_id text, ADD COLUMN transducer_cwater_elev_series_id text, ADD COLUMN transducer_dseries_id text, ADD COLUMN transducer_dtemp_series_id text, ADD COLUMN transducer_dpressure_series_id text, ADD COLUMN transducer_dwater_depth_series_id text, ADD COLUMN transducer_dwater_elev_series_id text, ADD COLUMN new_logger_series_id text, ADD COLUMN new_logger_id text, ADD COLUMN generate_series_id text, ADD COLUMN transducer_apressure text, ADD COLUMN transducer_awater_depth text, ADD COLUMN transducer_awater_elev text, ADD COLUMN transducer_bpressure text, ADD COLUMN transducer_bwater_depth text, ADD COLUMN transducer_bwater_elev text, ADD COLUMN transducer_cpressure text, ADD COLUMN transducer_cwater_depth text, ADD COLUMN transducer_cwater_elev text, ADD COLUMN transducer_dpressure text, ADD COLUMN transducer_dwater_depth text, ADD COLUMN transducer_dwater_elev text;
ALTER TABLE dt_chain_of_custody ADD COLUMN temp_test_id text, ADD COLUMN note_table_id text;
ALTER TABLE dt_task ADD COLUMN facility_folder_name text, ADD COLUMN create_task_folders text;
ALTER TABLE dt_equipment ADD COLUMN dt_equipment_size text, ADD COLUMN size text, ADD COLUMN equip_size text, ADD COLUMN equipment_status text, ADD COLUMN equipment_install_date text;
ALTER TABLE dt_sample ADD COLUMN lab_sample_pdf text, ADD COLUMN reportable text, ADD COLUMN euid int;
CREATE TABLE dt_field_result (facility_id int, geography text, ph text, do_value text, orp text, cond text, temp text, bpsvr4 text, transparency60_max2 text, transparency100_max text, transparency100_max2 text, transparency_secchi_max text, transparency_secchi_max2 text, sample_desc_lake text, sample_desc text, county_code text, activity_start_date text, activity_end_date text, analysis_end_date text, preparation_start_date text, preparation_end_date text, create_file_id text, sys_loc_code text, file_place_code text, project_id text, sampler text, new_facility_id text, chemical_name text, test_idtt60 text, test_idtt100 text, test_idttsecchi text, test_idcolor text, secchi_depth_bottom text, transparency60_max text, file_type text, activity_relative_depth_name3 text, activity_relative_depth_name2 text, hydro_sample_id text, prjtask_code text, result_value text, calibration_date text, sample_sys_loc_code text, weather text, last_file_id text, dnapl_analyte_detail text, reportable_yn text, water_level_date text, water_levelpurge_date text, lnapl_analyte_detail text, solinst_date text, result_other1_numeric text, result_other5_numeric text, flow_meter_calib text, ph_meter_calib text, temp_meter_calib text, dometer_calib text, conduct_meter_calib text, turbidity_meter_calib text, chlorine_meter_calib text, other1_meter_calib text, other5_meter_calib text, water_quality_visual_manual_test_id text, water_quality_i1586_test_id text, water_quality2550_test_id text, water_quality4500_ogtest_id text, water_quality2510_test_id text, water_quality3305_test_id text, water_quality2320_btest_id text, water_quality2340_test_id text, water_quality9222_dtest_id text, water_quality4500_nh3_test_id text, water_quality4500_no2_test_id text, water_quality4500_no3_test_id text, water_quality4500_nortest_id text, water_quality4500_phtest_id text, water_quality4500_pgtest_id text, water_quality2540_ctest_id text, water_quality2540_dtest_id text, water_quality4500_cltest_id text, water_quality4500_so4_test_id text, water_quality_d1889_test_id text, water_quality_method_other2_test_id text, water_quality_method_other3_test_id text, water_quality_method_other4_test_id text, water_quality_method_other5_test_id text, water_quality_method_other6_test_id text, end_date_time text, facility_idfrom_facility_code text, measurement_date_time_for_facility text, fld_qualifier text, start_date_time text, result_numeric numeric, method_other1 text, method_other5 text, water_quality_method_other1_test_id text, logger_date text, sample_time text);
CREATE TABLE dt_biological_sample (facility_id int, sample_id int);
CREATE TABLE dt_biological_result (facility_id int, sample_id int);
CREATE TABLE dt_location_parameter (facility_id int, reading1_ppm text, reading1_lel text, reading1_gas text, reading2_ppm text, reading2_lel text, reading2_gas text, reading3_ppm text, reading3_lel text, reading3_gas text, reading4_ppm text, reading4_lel text, reading4_gas text, reading5_ppm text, reading5_lel text, reading5_gas text, subfacility_code text, sample_loc text, water_use_loc_purpose text, parent_loc_code text);
CREATE TABLE dt_downhole_point_data (facility_id int, param_code text, param_value text, drill_depth text, downforce_param text, hammer_param text, blowcount1_param text, blowcount2_param text, blowcount3_param text);
CREATE TABLE dt_sample_parameter (facility_id int, param_value text, sys_sample_code_geo text, filtered_date text, find_sample_date_geo text, sample_lab_matrix_code text, sample_id int, sys_sample_code text, liquid_limit text, quantity text);
CREATE TABLE dt_inspection (facility_id int, param_code text, inspector text, inspection_date text);
CREATE TABLE dt_result (facility_id int, cas_rn text, result_unit text, result_value text, depth_values text, limits text, detect_flag text, depth_unit text, end_depth text, quantitation_limit text, detection_limit_unit text, method_detection_limit text, reporting_detection_limit text, result_numeric text, data_logger_test_id text, test_id int, sample_id int, sys_sample_code text);
CREATE TABLE at_equipment_location (facility_id int);
CREATE TABLE dt_coordinate (facility_id int);
CREATE TABLE dt_coordinate_alternate (facility_id int);
CREATE TABLE dt_well_segment (facility_id int);
CREATE TABLE at_spm_chain_of_custody (facility_id int);
CREATE TABLE dt_well_redevelopment (facility_id int, development_date text);
ALTER TABLE dt_logger ADD COLUMN custom_field_1 text;
ALTER TABLE dt_logger_series ADD COLUMN facility_id int;
ALTER TABLE dt_logger_datum ADD COLUMN series_name text;
ALTER TABLE dt_sample ADD COLUMN start_depth numeric;
ALTER TABLE dt_file ADD COLUMN file_type text;
CREATE TABLE dt_test (facility_id int, test_id int PRIMARY KEY DEFAULT nextval('id_seq'), sample_id int, analytic_method text, analysis_date text, fraction text,
  test_type text, column_number text, biological_intent text, taxon text);
ALTER TABLE dt_field_result ADD COLUMN end_date text;
ALTER TABLE dt_field_result ADD COLUMN cas_rn text;
-- SQL Server compares text with a bigint parameter by converting; so does this operator.
CREATE FUNCTION text_eq_bigint(text, bigint) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$ SELECT $1 = $2::text $$;
CREATE OPERATOR = (LEFTARG = text, RIGHTARG = bigint, FUNCTION = text_eq_bigint);
CREATE TABLE dt_drill_activity (facility_id int, sys_loc_code text, start_date timestamp);
