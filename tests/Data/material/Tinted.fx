float4x4 WorldViewProjectionMatrix;
float4 TintColor;
float Strength;
texture BaseTexture;

float4 VS(float4 Position : POSITION) : POSITION
{
    return mul(Position, WorldViewProjectionMatrix);
}

float4 PS() : COLOR
{
    return TintColor * Strength;
}

technique Tint
{
    pass P0
    {
        VertexShader = compile vs_2_0 VS();
        PixelShader = compile ps_2_0 PS();
    }
}
