// The textured material of the Blockanoidz DX renderer: the base texture lit by the diffuse and
// ambient colours.
float4x4 WorldViewProjection;
float4 DiffuseColor = { 1.0f, 1.0f, 1.0f, 1.0f };
float4 AmbientColor = { 0.5f, 0.5f, 0.5f, 1.0f };
texture BaseTexture;

sampler BaseSampler = sampler_state
{
    Texture = <BaseTexture>;
    MinFilter = Linear;
    MagFilter = Linear;
};

struct VS_OUTPUT
{
    float4 Position : POSITION;
    float2 TexCoord : TEXCOORD0;
};

VS_OUTPUT VS(float4 Position : POSITION, float3 Normal : NORMAL, float2 TexCoord : TEXCOORD0)
{
    VS_OUTPUT Out;
    Out.Position = mul(Position, WorldViewProjection);
    Out.TexCoord = TexCoord;
    return Out;
}

float4 PS(float2 TexCoord : TEXCOORD0) : COLOR
{
    return tex2D(BaseSampler, TexCoord) * saturate(DiffuseColor + AmbientColor);
}

technique StandardTextured
{
    pass P0
    {
        VertexShader = compile vs_2_0 VS();
        PixelShader = compile ps_2_0 PS();
    }
}
