/*
 * Carries one item number: its text form, the schema it is checked against, its identifiers and
 * hierarchy level, and flags that describe the number rather than set it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public class ItemNumberDto
    {
        public Guid Id { get; set; }

        public string StringRepresentation { get; set; }

        /// <summary>
        /// ReadOnly(true) is only component-model metadata, so the public setter still accepts
        /// writes.
        /// </summary>
        [ReadOnly(true)]
        public bool IsSchemaCompliant { get; set; }

        public ItemNumberSchemaDto ItemNumberSchema { get; set; }

        public List<string> Identifiers { get; set; }

        [ReadOnly(true)]
        public bool IsLot { get; set; }

        public int HierarchyLevel { get; set; }

        [ReadOnly(true)]
        public bool IsAttachedToPosition { get; set; }

        /// <summary>
        /// Internal, so code outside this assembly cannot read or set it.
        /// </summary>
        internal ItemNumberSchemaDto ItemNumberSchemaBeforeMapping { get; set; }
    }
}
