-- Stand-in for the Oracle data dictionary that the program reads, applied to the PostgreSQL
-- database that plays the Oracle server (oracle-pg.sh). USER_TABLES and USER_TAB_COMMENTS come from
-- PostgreSQL itself, for the schema named after the connected login; the archive-log and DBA
-- figures, which PostgreSQL does not keep, are plain tables filled by whoever plays the DBA.
-- Applying it again does no harm.

CREATE OR REPLACE VIEW public.user_tables AS
SELECT c.relname::text AS table_name,
       COALESCE(ts.spcname, 'pg_default')::text AS tablespace_name,
       NULL AS cluster_name, NULL AS iot_name, NULL AS status, NULL AS pct_free, NULL AS pct_used,
       NULL AS ini_trans, NULL AS max_trans, NULL AS initial_extent, NULL AS next_extent,
       NULL AS min_extents, NULL AS max_extents, NULL AS pct_increase, NULL AS freelists,
       NULL AS freelist_groups, NULL AS logging, NULL AS backed_up,
       CASE WHEN st.analyzed IS NOT NULL THEN c.reltuples::numeric END AS num_rows,
       CASE WHEN st.analyzed IS NOT NULL THEN c.relpages::numeric END AS blocks,
       NULL AS empty_blocks, NULL AS avg_space, NULL AS chain_cnt, NULL AS avg_row_len,
       NULL AS avg_space_freelist_blocks, NULL AS num_freelist_blocks, NULL AS degree,
       NULL AS instances, NULL AS cache, NULL AS table_lock,
       CASE WHEN st.analyzed IS NOT NULL THEN c.reltuples::numeric END AS sample_size,
       st.analyzed::timestamp(0) AS last_analyzed,
       NULL AS partitioned, NULL AS iot_type, NULL AS temporary, NULL AS secondary, NULL AS nested,
       NULL AS buffer_pool, NULL AS flash_cache, NULL AS cell_flash_cache, NULL AS row_movement,
       NULL AS global_stats, NULL AS user_stats, NULL AS duration, NULL AS skip_corrupt,
       NULL AS monitoring, NULL AS cluster_owner, NULL AS dependencies, NULL AS compression,
       NULL AS compress_for, NULL AS dropped, NULL AS read_only, NULL AS segment_created,
       NULL AS result_cache, NULL AS clustering, NULL AS activity_tracking, NULL AS dml_timestamp,
       NULL AS has_identity, NULL AS container_data, NULL AS inmemory, NULL AS inmemory_priority,
       NULL AS inmemory_distribute, NULL AS inmemory_compression, NULL AS inmemory_duplicate
  FROM pg_class c
  JOIN pg_namespace n ON n.oid = c.relnamespace
  LEFT JOIN pg_tablespace ts ON ts.oid = c.reltablespace
  LEFT JOIN LATERAL (SELECT GREATEST(s.last_analyze, s.last_autoanalyze) AS analyzed
                       FROM pg_stat_all_tables s WHERE s.relid = c.oid) st ON true
 WHERE n.nspname = current_user AND c.relkind IN ('r', 'p');

CREATE OR REPLACE VIEW public.user_tab_comments AS
SELECT c.relname::text AS table_name, obj_description(c.oid, 'pg_class') AS comments
  FROM pg_class c
  JOIN pg_namespace n ON n.oid = c.relnamespace
 WHERE n.nspname = current_user AND c.relkind IN ('r', 'p', 'v');

CREATE TABLE IF NOT EXISTS public.v$archived_log (
    completion_time timestamp,
    blocks numeric,
    block_size numeric,
    status text
);

CREATE SCHEMA IF NOT EXISTS sys;

CREATE TABLE IF NOT EXISTS sys.dba_data_files (
    tablespace_name text,
    file_name text,
    status text,
    autoextensible text,
    bytes numeric,
    user_bytes numeric,
    maxbytes numeric
);

CREATE TABLE IF NOT EXISTS sys.dba_tablespaces (
    tablespace_name text,
    status text
);

CREATE TABLE IF NOT EXISTS sys.dba_free_space (
    tablespace_name text,
    bytes numeric
);

CREATE OR REPLACE VIEW public.dba_data_files AS SELECT * FROM sys.dba_data_files;
CREATE OR REPLACE VIEW public.dba_tablespaces AS SELECT * FROM sys.dba_tablespaces;

GRANT USAGE ON SCHEMA sys TO PUBLIC;
GRANT SELECT ON ALL TABLES IN SCHEMA sys TO PUBLIC;
GRANT SELECT ON public.user_tables, public.user_tab_comments, public.v$archived_log,
                public.dba_data_files, public.dba_tablespaces TO PUBLIC;
